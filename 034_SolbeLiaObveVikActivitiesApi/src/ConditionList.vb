''' <summary>
''' Defines list if conditions.
''' </summary>
Public Class ConditionList
	Inherits List(Of Condition)

	Public Sub New()
		' With no Mode set, every condition must apply.
		Mode = ConditionListMode.All
	End Sub

	''' <summary>
	''' How to combine conditions.  OR or AND.
	''' </summary>
	Public Property Mode As ConditionListMode

	''' <summary>
	''' Checks if item applies to the condition list.
	''' </summary>
	Public Function AppliesTo(source As IVariableSource) As Boolean
		' For an empty list, All and None return True and Any returns False.
		Select Case Mode
			Case ConditionListMode.All
				Return AllAppliesTo(source)

			Case ConditionListMode.Any
				Return AnyAppliesTo(source)

			Case ConditionListMode.None
				Return NoneAppliesTo(source)

			Case Else
				' Undefined enum values throw instead of defaulting.
				Throw New InvalidOperationException("Invalid condition: " & Mode)
		End Select
	End Function

	Public Function AllAppliesTo(source As IVariableSource) As Boolean
		For Each c In Me
			' Stops at the first failing condition, so later conditions are not evaluated.
			If Not c.AppliesTo(source) Then
				Return False
			End If
		Next
		Return True
	End Function

	Public Function AnyAppliesTo(source As IVariableSource) As Boolean
		For Each c In Me
			' Stops at the first match.
			If c.AppliesTo(source) Then
				Return True
			End If
		Next

		Return False
	End Function

	Public Function NoneAppliesTo(source As IVariableSource) As Boolean
		For Each c In Me
			If c.AppliesTo(source) Then
				Return False
			End If
		Next
		Return True
	End Function
End Class

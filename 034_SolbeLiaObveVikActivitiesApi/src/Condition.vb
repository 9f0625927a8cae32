''' <summary>
''' Condition used by <see cref="If"/> and <see cref="Switch(Of T)"/> activities.
''' </summary>
Public MustInherit Class Condition
	''' <summary>
	''' Implementations decide whether source meets this single condition.
	''' </summary>
	Public MustOverride Function AppliesTo(source As IVariableSource) As Boolean
End Class

''' <summary>
''' Holds an evaluated value and an expression string as a comparable value type. Equals, = and
''' &lt;&gt; need an exact ParameterValue and match both EvaluatedValue and Expression, the
''' expression case-sensitively. CompareTo orders by EvaluatedValue alone through Comparer.Default,
''' so two values that sort as equal can still be unequal. CompareTo(Object) throws
''' InvalidOperationException for other types. IsNullOrEmpty is true only when the expression is
''' empty or Nothing and the value is Nothing or prints as empty. ToString shows the value, then the
''' expression in parentheses when it differs: value 10 with expression D1*2 gives 10(D1*2).
''' </summary>
Public Structure ParameterValue : Implements IComparable, IComparable(Of ParameterValue)

	Private _evaluatedValue As Object
	Private _expression As String
	Public Shared ReadOnly Empty As ParameterValue

	Shared Sub New()
		Empty = New ParameterValue()
		Empty.Expression = String.Empty
	End Sub

	Public Property EvaluatedValue As Object
		Get
			Return Me._evaluatedValue
		End Get
		Set(value As Object)
			Me._evaluatedValue = value
		End Set
	End Property

	Public Property Expression As String
		Get
			Return Me._expression
		End Get
		Set(value As String)
			Me._expression = value
		End Set
	End Property

	''' <summary>The picked item a value came from (a list row or a tree item); not part of equality.</summary>
	Public Property RawData As Object

	Public Shared Operator <>(value1 As ParameterValue, value2 As ParameterValue) As Boolean
		Return Not (value1.Equals(value2))
	End Operator

	Public Shared Operator =(value1 As ParameterValue, value2 As ParameterValue) As Boolean
		Return (value1.Equals(value2))
	End Operator

	Public Overrides Function Equals(obj As Object) As Boolean
		Dim result As Boolean = False

		' Check parameters
		If (obj Is Nothing) Then
			Return False
		End If

		If Not (obj.GetType().Equals(GetType(ParameterValue))) Then
			Return False
		End If

		Dim other As ParameterValue = DirectCast(obj, ParameterValue)
		Dim sameValue = False
		Dim sameExpression = False

		' Compare values
		If (EvaluatedValue Is Nothing) Then
			If (other.EvaluatedValue Is Nothing) Then
				sameValue = True
			End If
		Else
			If (EvaluatedValue.Equals(other.EvaluatedValue)) Then
				sameValue = True
			End If
		End If

		' Compare expressions
		If (Expression Is Nothing) Then
			If (other.Expression Is Nothing) Then
				sameExpression = True
			End If
		Else
			If (Expression.Equals(other.Expression)) Then
				sameExpression = True
			End If
		End If

		result = sameValue And sameExpression

		' Return the result
		Return result
	End Function

	Public Function IsNullOrEmpty() As Boolean
		Dim result As Boolean = False

		If String.IsNullOrEmpty(Me.Expression) Then

			If Me.EvaluatedValue Is Nothing OrElse
			   String.IsNullOrEmpty(Me.EvaluatedValue.ToString()) Then
				result = True
			End If

		End If

		Return result
	End Function

	Public Overrides Function GetHashCode() As Integer
		Dim result As Integer = 0
		If (Not Me._expression Is Nothing) Then
			result = result Or Me._expression.GetHashCode
		End If

		If (Not Me._evaluatedValue Is Nothing) Then
			result = result Or Me._evaluatedValue.GetHashCode()
		End If

		Return result
	End Function

	Public Overrides Function ToString() As String
		Dim result As String = String.Empty

		If (Me._evaluatedValue Is Nothing) Then
			result = String.Empty
		Else
			result = Me._evaluatedValue.ToString()
		End If

		If (Not String.IsNullOrEmpty(Me._expression) AndAlso
			Not Me._expression.Equals(result)) Then

			result += "(" & Me._expression & ")"

		End If

		Return result
	End Function

	Public Function CompareTo(other As ParameterValue) As Integer _
	   Implements IComparable(Of ParameterValue).CompareTo
		Return System.Collections.Comparer.Default.Compare(Me.EvaluatedValue,
														   other.EvaluatedValue)
	End Function

	Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
		Dim result As Integer

		If (obj.GetType() Is GetType(ParameterValue)) Then
			result = Me.CompareTo(DirectCast(obj, ParameterValue))
		Else
			Throw New InvalidOperationException(
				"ParameterValue can be compared only with objects of same type")
		End If

		Return result
	End Function

End Structure

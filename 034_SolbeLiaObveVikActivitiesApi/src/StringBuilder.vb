''' <summary>
''' Wraps System.Text.StringBuilder behind IStringBuilder: the optional constructor value seeds the
''' text, Append and AppenLine forward to the inner builder, and ToString returns the result.
''' </summary>
Public Class StringBuilder
	Implements IStringBuilder

	Public Sub New(Optional value As String = Nothing)
		_builder = New System.Text.StringBuilder(value)
	End Sub

	Public Sub Append(value As String) Implements IStringBuilder.Append
		_builder.Append(value)
	End Sub

	Public Sub AppenLine(value As String) Implements IStringBuilder.AppenLine
		_builder.AppendLine(value)
	End Sub

	Public Overrides Function ToString() As String
		Return _builder.ToString()
	End Function

	Private _builder As System.Text.StringBuilder
End Class

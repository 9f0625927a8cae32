''' <summary>
''' Used to define items in a list of options.
''' </summary>
Public Class ListOptionItem
    ''' <summary>
    ''' Value may hold any type. DisplayName is only the text shown to the user.
    ''' </summary>
    Public Sub New(displayName As String, value As Object)
		Me.DisplayName = displayName
		Me.Value = value
	End Sub

	''' <summary>
	''' Item display name shown to the user in UI.
	''' </summary>
	Public Property DisplayName As String

	''' <summary>
	''' Item value.
	''' </summary>
	Public Property [Value] As Object
End Class

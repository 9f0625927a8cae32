' Hashes the activity's text value with SHA-1 when the activity completes, then appends a number
' built from that hash to the string builder passed in.
Imports System.Activities
Imports System.Security.Cryptography
Imports System.Text
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities

	<ActivityGroup("To be removed")>
	Public Class FindItemId
		Inherits StringBuilderActivity

		Public Property StringBuilder() As InArgument(Of Api.IStringBuilder) = New Microsoft.VisualBasic.Activities.VisualBasicValue(Of Api.IStringBuilder)("StringBuilder")


		Protected Overrides Sub OnCompleted(context As System.Activities.NativeActivityContext)
			Dim builder2 As Api.IStringBuilder = StringBuilder.Get(context)
			If Not builder2 Is Nothing Then
				Dim code As String = Value.Get(context)
				If String.IsNullOrEmpty(code) Then code = String.Empty
				Using hasher As SHA1 = SHA1.Create()
					Dim hashBytes() As Byte = hasher.ComputeHash(Encoding.UTF8.GetBytes(code))
					' Only the first four hash bytes are used, each written as unpadded decimal,
					' so bytes 7 and 200 add "7200" and the output runs from 4 to 12 digits.
					For i As Integer = 0 To 3
						builder2.Append(hashBytes(i).ToString)
					Next
				End Using
			End If
			MyBase.OnCompleted(context)
		End Sub

	End Class
End Namespace

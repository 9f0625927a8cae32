' File-dialog command that uses a Windows Forms SaveFileDialog. Its constructor passes all four
' arguments to the base class unchanged.
Imports System.Windows.Forms
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.Library.Application
	Public Class SaveFileAsCommand
		Inherits FileDialogCommand

		Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer, localizationPath As String, filter As String, checkIfExists As Boolean)
			MyBase.New(serviceContainer, localizationPath, filter, checkIfExists)
		End Sub

		Protected Overrides Function CreateDialog() As FileDialog
			Dim dlg As New SaveFileDialog()
			' With this set, the dialog asks for confirmation before an existing file is chosen as
			' the target.
			dlg.OverwritePrompt = True
			Return dlg
		End Function
	End Class
End Namespace

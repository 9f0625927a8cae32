' Shows an open-file dialog through the base file-dialog command and, when the user confirms,
' stores the full set of selected paths alongside the single SelectedFileName that the base class
' keeps.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.Library.Application
Public Class BrowseForFileCommand
	Inherits FileDialogCommand
		
		Private _allowMultiple As Boolean
		''' <summary>
		''' Stays Nothing until a dialog closes with OK; a cancelled dialog leaves the previous
		''' selection in place.
		''' </summary>
		Private _fileNames As IEnumerable(Of String)

		Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer, localizationPath As String, filter As String, checkIfExists As Boolean, Optional allowMultiple As Boolean = False)
			MyBase.New(serviceContainer, localizationPath, filter, checkIfExists)
      
			_allowMultiple = allowMultiple
		End Sub

		Public Property AllowMultiple() As Boolean
			Get
				Return _allowMultiple
			End Get
			Set(value As Boolean)
				_allowMultiple = value
			End Set
		End Property

		Public ReadOnly Property FileNames() As IEnumerable(Of String)
			Get
				Return _fileNames
			End Get
		End Property

		Protected Overrides Sub OnDialogClosed(dialog As FileDialog, result As DialogResult)
			MyBase.OnDialogClosed(dialog, result)

			If result = DialogResult.OK Then
				_fileNames = dialog.FileNames
			End If

		End Sub

		Protected Overrides Function CreateDialog() As FileDialog
			' Read each time a dialog is built, so a change to AllowMultiple takes effect on the
			' next execution.
			Dim result As New OpenFileDialog() With {
				.Multiselect = _allowMultiple
			}
			Return result
		End Function


End Class
End Namespace

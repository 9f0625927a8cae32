' Shared base for commands that show a file dialog. A subclass supplies the dialog, and this class
' configures it from the filter, the existence check, the initial directory and the last
' selection. It shows the dialog modally and then passes the result to an overridable hook.
' SelectedFileName persists between executions, so the next dialog opens on the previous choice.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.Library.Application
Public MustInherit Class FileDialogCommand
	Inherits CommandPresenterBase

	Private ReadOnly _filter As String
	Private ReadOnly _checkIfExists As Boolean

	Private _initialDirectory As String
	Public Property InitialDirectory() As String
		Get
			Return _initialDirectory
		End Get
		Set(ByVal value As String)
			' Equal values, including two Nothing values, raise no PropertyChanged.
			If String.Equals(_initialDirectory, value) Then
				Return
			End If
			_initialDirectory = value
			OnPropertyChanged(New PropertyChangedEventArgs(NameOf(InitialDirectory)))
		End Set
	End Property


	Private _selectedFileName As String

	Protected Sub New(serviceContainer As SolbeLia.Interfaces.Application.IServiceContainer, localizationPath As String, filter As String, checkIfExists As Boolean)
		MyBase.New(serviceContainer, localizationPath)
    
		CanExecute = True
		_filter = filter
		_checkIfExists = checkIfExists
	End Sub

	Public Sub New(serviceContainer As SolbeLia.Interfaces.Application.IServiceContainer, localizationPath As String, helpTopic As String, filter As String, checkIfExists As Boolean)
		MyBase.New(serviceContainer, localizationPath, helpTopic)
    
		CanExecute = True
		_filter = filter
		_checkIfExists = checkIfExists
	End Sub

	Protected MustOverride Function CreateDialog() As FileDialog

	Public Property SelectedFileName() As String
		Get
			Return _selectedFileName
		End Get
		Set(value As String)
			If String.Equals(_selectedFileName, value) Then
				Return
			End If
			_selectedFileName = value
			OnPropertyChanged(New PropertyChangedEventArgs(NameOf(SelectedFileName)))
		End Set
	End Property


	Protected Overrides Sub DoExecute(parameter As Object)
		OnExecuting(EventArgs.Empty)

		Dim result As DialogResult
		' The Using block disposes the dialog after OnDialogClosed, so overrides must read dialog
		' data inside the hook.
		Using theDialog As FileDialog = CreateDialog()
			theDialog.Filter = _filter
			' An empty or Nothing directory leaves the dialog at its own default location.
			If Not String.IsNullOrEmpty(_initialDirectory) Then
				theDialog.InitialDirectory = _initialDirectory
			End If
			theDialog.FileName = _selectedFileName
			theDialog.CheckFileExists = _checkIfExists
			result = theDialog.ShowDialog()
			OnDialogClosed(theDialog, result)
		End Using

		' Listeners receive the dialog result through DialogResultEventArgs.
		OnExecuted(New DialogResultEventArgs(result))
	End Sub

	Protected Overridable Sub OnDialogClosed(dialog As FileDialog, result As DialogResult)
    
		' Only OK updates the selection; cancelling keeps the previous file name.
		If (result = DialogResult.OK) Then
			SelectedFileName = dialog.FileName
		End If
	End Sub
End Class
End Namespace

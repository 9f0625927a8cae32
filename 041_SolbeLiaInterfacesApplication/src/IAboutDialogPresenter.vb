Public Interface IAboutDialogPresenter
	Inherits IPresenter

	''' <summary>
	''' Gets the product name.
	''' </summary>
	''' <value>
	''' The product name.
	''' </value>
	ReadOnly Property ProductName As String

	''' <summary>
	''' Gets the application version.
	''' </summary>
	''' <value>
	''' The version.
	''' </value>
	ReadOnly Property Version As Version

	''' <summary>
	''' Gets the copyright information.
	''' </summary>
	''' <value>
	''' The copyright information.
	''' </value>
	ReadOnly Property Copyright As String

	''' <summary>
	''' Gets the company name.
	''' </summary>
	ReadOnly Property CompanyName As String

	''' <summary>
	''' Gets the description.
	''' </summary>
	''' <value>
	''' The description.
	''' </value>
	ReadOnly Property Description As String

	''' <summary>
	''' Gets a reference to the presenter containing the command
	''' used to open the documentation viewing the release notes.
	''' </summary>
	ReadOnly Property ShowReleaseNotesCommand As ICommandPresenter

	''' <summary>
	''' Gets a reference to the presenter containing the command
	''' used to close the dialog.
	''' </summary>
	ReadOnly Property CloseCommand As ICommandPresenter

End Interface

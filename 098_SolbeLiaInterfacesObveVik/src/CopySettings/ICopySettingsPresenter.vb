' Top-level presenter of the copy settings editor. It offers profile new, open, save and save-as
' commands and shows the profile file name.
Namespace CopySettings
Public Interface ICopySettingsPresenter
    Inherits Application.IPresenter
    ReadOnly Property CreateNewProfileCommand() As Application.ICommandPresenter
    ReadOnly Property OpenProfileCommand() As Application.ICommandPresenter
    ReadOnly Property SaveProfileCommand() As Application.ICommandPresenter
    ReadOnly Property SaveProfileAsCommand() As Application.ICommandPresenter
    ReadOnly Property NextPageCommand() As Application.ICommandPresenter
    ReadOnly Property PreviousPageCommand() As Application.ICommandPresenter
    ReadOnly Property ProfileFileName() As String
    ''' <summary>
    ''' Typed only as IPresenter, so any settings page presenter can appear here as the page that
    ''' NextPageCommand and PreviousPageCommand move between.
    ''' </summary>
    ReadOnly Property CurrentPresenter() As Application.IPresenter
End Interface
End Namespace

''' <summary>
''' The application object that IProfileEditorApi describes: COM clients activate the editor and
''' read the file of the profile it edits.
''' </summary>
Partial Public Class Application
    Implements IProfileEditorApi

    ''' <summary>
    ''' Brings the main window to the front.
    ''' </summary>
    Public Sub Activate() Implements IProfileEditorApi.Activate
        If MainUserInterface IsNot Nothing Then MainUserInterface.Activate()
    End Sub

    ''' <summary>
    ''' The file of the profile being edited; Nothing when no profile is open.
    ''' </summary>
    Public ReadOnly Property ActiveProfilePath As String Implements IProfileEditorApi.ActiveProfilePath
        Get
            Dim mode = TryCast(ActiveMode, ProfileEditorMode)
            If mode Is Nothing OrElse mode.Profile Is Nothing Then Return Nothing
            Return mode.Profile.FullPath
        End Get
    End Property

End Class

' Adds a context-menu entry for one feature XML file. The constructor takes the entry's header and
' tooltip from the file's root Name and Description attributes. Executing the entry appends a new
' BuiltinFeatureSection to the current section and attaches a matching child presenter. It then
' queues a background rebuild of the editor mode.
Imports System.IO
Imports System.Threading
Imports SolbeLia.ObveVik

Public Class AddBuiltinFeatureMenuItem
    Inherits ProfileSectionContextMenuItem

    ''' <summary>
    ''' Feature file this entry stands for. It is read once when the entry is built, and its bare
    ''' name is copied onto every section the entry adds.
    ''' </summary>
    Private _fileInfo As FileInfo

    Friend Sub New(parent As ProfileSectionContextMenuItem, fileInfo As FileInfo)
        MyBase.New(parent, String.Empty)
        Me.CanExecute = True
        _fileInfo = fileInfo
        ReadProperties()
    End Sub

    Private Sub ReadProperties()
        Try

            Dim featureDocument = Xml.Linq.XDocument.Load(_fileInfo.FullName)
            Me.Header = featureDocument.Root.@Name
            Me.ToolTip = featureDocument.Root.@Description


        Catch ex As Exception
            Me.Header = _fileInfo.Name

        End Try
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        Dim parent As ProfileSection = SectionPresenter.Section
        Dim section = New BuiltinFeatureSection()
        Dim builtinFeaturePath = String.Format("{0}\Features", Path.GetDirectoryName(GetType(ProfileSection).Assembly.Location))
        section.FileName = _fileInfo.Name
        section.Name = Header
        section.Description = ToolTip
        ' The section joins the model first, and only then is its presenter created and added
        ' under this presenter.
        parent.AddChild(section, Nothing)
        Dim newSectionPresenter = Me.ServiceContainer.GetService(Of SectionPresenterFactory).Create(Me.ServiceContainer, section)
        SectionPresenter.AddChild(newSectionPresenter)

        Dim modePresenter As ProfileEditorModePresenter = SectionPresenter.Root.ProfileEditorModePresenter
        ' The rebuild runs as a queued application task. Rebuild is called twice with the same
        ' token, first with False and then with True.
        modePresenter.Mode.Application.EnqueueTask(
            Sub(token As CancellationToken)
                modePresenter.Rebuild(token, False)
                modePresenter.Rebuild(token, True)
            End Sub, "Rebuild features", Nothing, Nothing, False, False)
    End Sub
End Class

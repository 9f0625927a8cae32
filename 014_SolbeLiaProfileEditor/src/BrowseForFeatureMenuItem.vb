' Adds a feature to the profile from a .cwfx file the user picks. It opens a file dialog that
' starts in the profile's folder. On OK it creates a FileBasedFeatureSection, attaches it to the
' current section, builds and attaches a matching presenter, and then rebuilds the editor mode.
' All of this work happens in the Executed handler, which is registered before the command runs.
Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.ObveVik.Activities.Designers

Public Class BrowseForFeatureMenuItem
    Inherits ProfileSectionContextMenuItem

    Friend Sub New(ByVal parent As ProfileSectionContextMenuItem, ByVal sectionPresenter As ProfileSectionPresenter)
        MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.ByType.FeatureSection.BrowseForFeatureMenuItem")
        Me.CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        Dim command = New Library.Application.BrowseForFileCommand(Me.ServiceContainer, String.Empty, "ObveVik Feature Fles (*.cwfx)|*.cwfx", True, False)
        ' The profile must be a VersionedXmlDocument, or CType throws InvalidCastException. A
        ' profile with no directory falls back to My Documents.
        Dim dir = (CType(Me.SectionPresenter.Section.RootSection.Profile, Library.Xml.VersionedXmlDocument)).DirectoryName
        If String.IsNullOrEmpty(dir) Then
            dir = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        End If
        command.InitialDirectory = dir

        AddHandler command.Executed, Sub(pSender, ee)

                                             If CType(ee, Library.Application.DialogResultEventArgs).Result = System.Windows.Forms.DialogResult.OK Then

                                                 Dim sFilename = command.SelectedFileName
                                                 Dim sProfilePath = (CType(Me.SectionPresenter.Section.RootSection.Profile, Library.Xml.VersionedXmlDocument)).DirectoryName
                                                 ' A file inside the profile folder is stored
                                                 ' relative to it, and any other file keeps its full
                                                 ' path. The separator test stops "C:\P2\a.cwfx" from
                                                 ' matching the folder "C:\P". For example, folder
                                                 ' "C:\P" and file "C:\P\f\a.cwfx" give "\f\a.cwfx",
                                                 ' while folder "C:\P\" gives "f\a.cwfx".
                                                 If Not String.IsNullOrEmpty(sProfilePath) AndAlso sFilename.Length > sProfilePath.Length AndAlso sFilename.StartsWith(sProfilePath) AndAlso
                                                    (sProfilePath(sProfilePath.Length - 1) = IO.Path.DirectorySeparatorChar OrElse
                                                     sFilename(sProfilePath.Length) = IO.Path.DirectorySeparatorChar OrElse
                                                     sFilename(sProfilePath.Length) = IO.Path.AltDirectorySeparatorChar) Then
                                                     sFilename = sFilename.Substring(sProfilePath.Length)
                                                 End If

                                                 Dim featureSection As FileBasedFeatureSection = New FileBasedFeatureSection
                                                 featureSection.FileName = sFilename
                                                 ' The section name, and so the header of
                                                 ' FileBasedFeatureSectionPresenter, is the file name
                                                 ' without its extension.
                                                 featureSection.Name = IO.Path.GetFileNameWithoutExtension(sFilename)

                                                 ' The model is updated first. A presenter is then
                                                 ' made for the new section through the
                                                 ' SectionPresenterFactory service and added under
                                                 ' this one. Rebuild runs only after both trees hold
                                                 ' the feature.
                                                 Me.SectionPresenter.Section.AddChild(featureSection, Nothing)

                                                 Dim presenter = Me.ServiceContainer.GetService(Of SectionPresenterFactory)().Create(Me.ServiceContainer, featureSection)

                                                 Me.SectionPresenter.AddChild(presenter)

                                                 Me.ProfileEditorModePresenter.Mode.Rebuild()
                                             End If
                                         End Sub

        command.Execute(Nothing)

    End Sub

End Class

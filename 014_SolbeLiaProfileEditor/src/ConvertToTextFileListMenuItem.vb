' Context menu command that turns a list section into a text-file list whose file path the user
' picks in a save dialog. The command is enabled only while the profile is not new and unsaved,
' and it re-evaluates that each time the profile raises Saved. On execution the dialog is passed
' to the conversion as a callback. If a section comes back, the selection moves to its presenter
' and the old presenter is removed.
Imports SolbeLia.ObveVik
Imports System.Windows.Forms

Public Class ConvertToTextFileListMenuItem
    Inherits ProfileSectionContextMenuItem

    Friend Sub New(parent As ProfileSectionContextMenuItem)
        MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.ByType.ListSection.ConvertToTextFileListMenuItem")

        ' When the section has no root section, CanExecute is left at whatever value it already
        ' had.
        Dim updateCanExecute As Action =
            Sub()
                If SectionPresenter.Section.RootSection IsNot Nothing Then
                    If SectionPresenter.Section.RootSection.Profile.DocumentIsNewAndHasNotYetBeenSaved Then
                        CanExecute = False

                    Else
                        CanExecute = True
                    End If
                End If
            End Sub

        ' The root section is read through the parent item's presenter. The Saved handler and the
        ' first evaluation happen only when both a root section and its profile exist.
        Dim rootSection = parent.SectionPresenter.Section.RootSection

        If rootSection IsNot Nothing AndAlso rootSection.Profile IsNot Nothing Then
            AddHandler rootSection.Profile.Saved, Sub(sender, e) updateCanExecute()

            ' Sets the initial state, because Saved fires only on later saves.
            updateCanExecute()
        End If
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        Dim section = DirectCast(SectionPresenter.Section, ListSection)

        Dim textFileListSection = section.ConvertToTextFileList(Function()

                                                                    ' The default file name drops the spaces from the
                                                                    ' section name, e.g. "Part List" becomes
                                                                    ' "PartList.txt".
                                                                    Dim defaultName = $"{section.Name.Replace(" ", "")}.txt"

                                                                    Using fileDialog As SaveFileDialog = New SaveFileDialog()
                                                                        fileDialog.FileName = defaultName
                                                                        fileDialog.InitialDirectory = section.RootSection.Profile.DirectoryName
                                                                        fileDialog.Filter = "Text files (*.txt)|*.txt|Csv files (*.csv)|*.csv|All files (*.*)|*.*"
                                                                        fileDialog.OverwritePrompt = True

                                                                        ' Cancelling the dialog returns Nothing to the
                                                                        ' conversion.
                                                                        If fileDialog.ShowDialog() = DialogResult.OK Then
                                                                            Return fileDialog.FileName
                                                                        End If

                                                                        Return Nothing
                                                                    End Using
                                                                End Function)

        ' A Nothing result leaves the original section and its presenter in place.
        If textFileListSection IsNot Nothing Then
            Dim presenter = SectionPresenter.RootSectionPresenter.FindPresenter(textFileListSection)

            If presenter IsNot Nothing Then
                ProfileEditorModePresenter.TrySetSelectedProfileSection(presenter)
            End If

            SectionPresenter.Remove()
        End If
    End Sub
End Class

' Edits a combined PDF output: besides the inherited document export editing it holds an
' upper-case extension flag, a help command and a checklist of the PDF outputs in the same print
' profile. The checklist is rebuilt from the section on revert and written back on commit as one
' semicolon-separated string of output ids.
Imports System.Collections.ObjectModel
Imports System.Text
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library

Public Class CombinedPdfOutputEditorPresenter
    Inherits PrintModeDocumentExportEditorPresenter

    Private _useUpperCaseFileExtension As Boolean
    Private _showHelpCommand As ShowHelpTopicCommand
    Private _includedPdfOutputs As New ObservableCollection(Of IncludePdfOutputPresenter)

    Friend Sub New(section As CombinedPdfOutputSectionPresenter, editorClosed As ObveVik.EditorClosedDelegate)
        MyBase.New(section, editorClosed)
        _useUpperCaseFileExtension = section.Section.UseUpperCaseFileExtension
        _showHelpCommand = New ShowHelpTopicCommand(ServiceContainer, Function() section.Section.GetHelpTopic(String.Empty))
    End Sub


    ''' <summary>
    ''' Hides the sheet, file naming and target directory groups, and hides IncludedPdfOutputs
    ''' because it is edited through the checklist instead.
    ''' </summary>
    Protected Overrides Function IncludeEditor(editor As ProfileSectionPropertyEditorPresenter) As Boolean
        Select Case editor.Property.GroupName
            Case "SheetHandling"
                'These properties are excluded because of the new sheet property.
                Return False
            Case "FileNaming"
                'These properties are excluded because of the new output file naming property.
                Return False
            Case "TargetDirectory"
                'These properties are excluded because of the target directory property.
                Return False
        End Select
        Select Case editor.Property.PropertyInfo.Name
            Case "IncludedPdfOutputs"
                Return False
            Case Else
                Return MyBase.IncludeEditor(editor)
        End Select
    End Function

    Public Property UseUpperCaseFileExtension As Boolean
        Get
            Return _useUpperCaseFileExtension
        End Get
        Set(value As Boolean)
            _useUpperCaseFileExtension = value
            OnPropertyChanged(NameOf(UseUpperCaseFileExtension))
        End Set
    End Property

    Public ReadOnly Property ShowHelpCommand As ShowHelpTopicCommand
        Get
            Return _showHelpCommand
        End Get
    End Property

    Public ReadOnly Property IncludedPdfOutputs As IEnumerable(Of IncludePdfOutputPresenter)
        Get
            Return _includedPdfOutputs
        End Get
    End Property


    Protected Overrides Sub RevertChanges()
        MyBase.RevertChanges()
        ' Clearing first keeps repeated reverts from adding duplicate entries.
        _includedPdfOutputs.Clear()

        ' Candidates are the PdfOutputSection children of the nearest parent PrintProfileSection,
        ' so the checklist follows profile order.
        Dim availablePdfOutputs = SectionPresenter.Section.FindParent(Of PrintProfileSection)().FindChildren(Of PdfOutputSection)(Nothing)
        Dim includedPdfOutputs = CType(SectionPresenter.Section, CombinedPdfOutputSection).IncludedPdfOutputs
        ' A missing value is treated as empty so Split can run.
        If includedPdfOutputs Is Nothing Then includedPdfOutputs = String.Empty
        ' For a stored value of "a;b", outputs with ids a and b are checked; ids that match no
        ' available output get no entry and so disappear on the next commit.
        Dim includedPdfOutputList = includedPdfOutputs.Split(";"c).ToList


        For Each pdfOutput In availablePdfOutputs
            Dim isChecked = False
            If includedPdfOutputList.Contains(pdfOutput.Id) Then isChecked = True

            Dim pdfOutputExportPresenter = New IncludePdfOutputPresenter(Me, pdfOutput, isChecked)

            _includedPdfOutputs.Add(pdfOutputExportPresenter)
        Next
    End Sub

    Protected Overrides Sub CommitChanges()
        MyBase.CommitChanges()
        ' The separator is added only before later ids, so checking a and c yields "a;c" with no
        ' trailing semicolon.
        Dim includedPdfOutputIds As New StringBuilder
        For Each pdfOutput In _includedPdfOutputs
            If pdfOutput.IsChecked Then
                If includedPdfOutputIds.Length > 0 Then includedPdfOutputIds.Append(";")
                includedPdfOutputIds.Append(pdfOutput.PdfOutput.Id)
            End If
        Next

        CType(SectionPresenter.Section, CombinedPdfOutputSection).IncludedPdfOutputs = includedPdfOutputIds.ToString
    End Sub

End Class

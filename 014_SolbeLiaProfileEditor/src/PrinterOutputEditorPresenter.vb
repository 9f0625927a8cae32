' Edits a printer output section with the generic editors, except for the printer name and
' landscape settings, which get none. The printer name is held in this presenter instead.
' RevertChanges loads it from the section, the PrinterName property carries edits with change
' notification, and CommitChanges writes it back after the base commit.
Imports SolbeLia.ObveVik
Imports System.ComponentModel

Public Class PrinterOutputEditorPresenter
  Inherits GenericEditorPresenter(Of PrinterOutputSectionPresenter)

  Friend Sub New(section As PrinterOutputSectionPresenter, editorClosed As EditorClosedDelegate)
    MyBase.New(section, editorClosed)
  End Sub

  Friend Overrides Sub OnProfileEditorPropertyChanged(p As ProfileSectionProperty)
    MyBase.OnProfileEditorPropertyChanged(p)
  End Sub

  Protected Overrides Function IncludeEditor(editor As ProfileSectionPropertyEditorPresenter) As Boolean
    Select Case editor.Property.PropertyInfo.Name
      Case NameOf(PrinterOutputSection.PrinterName), NameOf(PrinterOutputSection.Landscape)
        Return False
      Case Else
        Return MyBase.IncludeEditor(editor)
    End Select
  End Function

  Protected Overrides Sub CommitChanges()
    MyBase.CommitChanges()
    ' The printer name has no generic editor, so it is stored here from the presenter's own field.
    SectionPresenter.Section.PrinterName = _printerName
  End Sub

  Protected Overrides Sub RevertChanges()
    MyBase.RevertChanges()
    ' The field is set directly, so reverting does not mark the editor as changed; change
    ' notification is still raised so bound printer controls update.
    _printerName = SectionPresenter.Section.PrinterName
    OnPropertyChanged(New PropertyChangedEventArgs(NameOf(PrinterName)))
  End Sub

  Private _printerName As String
  Public Property PrinterName As String
    Get
      Return _printerName
    End Get
    Set(value As String)
      ' Visual Basic string comparison treats Nothing and an empty string as equal, so switching
      ' between them is not a change and raises nothing.
      If _printerName <> value Then
        _printerName = value
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(PrinterName)))
        UserMadeChanges()
      End If
    End Set
  End Property
End Class

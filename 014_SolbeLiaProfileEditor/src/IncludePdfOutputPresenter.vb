' Represents one PDF output as a checkable row under a combined PDF output editor, and reports
' each real change of its check state to that editor through UserMadeChanges.
Imports SolbeLia.ObveVik
Imports SolbeLia.Library

Public Class IncludePdfOutputPresenter
  Inherits PresenterBase

  Private ReadOnly _parent As CombinedPdfOutputEditorPresenter
  Private ReadOnly _pdfOutput As PdfOutputSection

  Friend Sub New(parent As CombinedPdfOutputEditorPresenter, pdfOutput As PdfOutputSection, isChecked As Boolean)
    MyBase.New(parent.ServiceContainer)
    _pdfOutput = pdfOutput
    _parent = parent
    ' The initial state is written to the field, so construction does not mark the editor as
    ' changed.
    _isChecked = isChecked
  End Sub

  Public ReadOnly Property Parent As CombinedPdfOutputEditorPresenter
    Get
      Return _parent
    End Get
  End Property

  Public ReadOnly Property PdfOutput As PdfOutputSection
    Get
      Return _pdfOutput
    End Get
  End Property

  Private _isChecked As Boolean

  Public Property IsChecked As Boolean
    Get
      Return _isChecked
    End Get
    Set(ByVal value As Boolean)
      If _isChecked <> value Then
        _isChecked = value
        _parent.UserMadeChanges()
      End If
    End Set
  End Property
End Class

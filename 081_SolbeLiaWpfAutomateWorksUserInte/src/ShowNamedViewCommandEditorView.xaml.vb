' Editor view for the named-view command; it holds its presenter in DataContext and blocks typed
' text that contains non-digits.
Imports System.Text.RegularExpressions
Imports System.Windows.Controls
Imports System.Windows.Input
Imports SolbeLia.Interfaces.Application

<Represents(GetType(SolbeLia.AutomateWorks.ShowNamedViewCommandEditor))> _
Partial Public Class ShowNamedViewCommandEditorView
  Implements IView

  Public Sub New()
    InitializeComponent()
  End Sub

  Public Property Presenter As IPresenter Implements IView.Presenter
    Get
      Return DataContext
    End Get
    Set(ByVal Value As IPresenter)
      DataContext = Value
    End Set
  End Property

  ''' <summary>
  ''' Setting Handled to True swallows the input, so "42" goes through but "4a" does not.
  ''' </summary>
  Private Sub NumericOnly(sender As Object, e As TextCompositionEventArgs)
    e.Handled = IsTextNumeric(e.Text)
  End Sub

  ''' <summary>
  ''' True when any character falls outside 0-9; empty text gives False.
  ''' </summary>
  Private Function IsTextNumeric(str As String) As Boolean
    Dim reg As New Regex("[^0-9]")
    Return reg.IsMatch(str)
  End Function

End Class

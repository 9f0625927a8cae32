' View for ShowNamedViewCommandEditor that keeps its presenter in DataContext and adds a
' typed-text filter that blocks non-digit characters.
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Imports Microsoft.Win32

Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for ShowNamedViewCommandEditorView2.xaml
''' </summary>
<Represents(GetType(ShowNamedViewCommandEditor))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class ShowNamedViewCommandEditorView2
    Inherits UserControl
    Implements IView

    Public Sub New()

        InitializeComponent()

    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set(value As IPresenter)

            Me.DataContext = value

        End Set
    End Property

    ''' <summary>
    ''' Marking the input handled stops it, so "7" passes, while "7a" or "-" is blocked; empty text
    ''' is let through.
    ''' </summary>
    Private Sub NumericOnly(ByVal sender As Object, ByVal e As TextCompositionEventArgs)
        e.Handled = IsTextNumeric(e.Text)
    End Sub

    Private Function IsTextNumeric(ByVal str As String) As Boolean
        ' The pattern matches any one character outside 0-9, so the function returns True when at
        ' least one non-digit is present.
        Dim reg = New Regex("[^0-9]")
        Return reg.IsMatch(str)
    End Function

End Class

' WPF code-behind for the view of FixedClassificationEditorPresenter. The presenter is stored in
' DataContext. Option Strict On requires the getter to cast explicitly, and the cast throws if
' DataContext holds something other than a presenter. The view also writes a trace entry when it
' initializes.
Option Explicit On
Option Strict On

Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

''' <summary>
''' Interaction logic for FixedClassificationEditorView.xaml
''' </summary>
<Interfaces.Application.Represents(GetType(FixedClassificationEditorPresenter))>
Partial Public Class FixedClassificationEditorView
    Inherits UserControl
    Implements IView

#Region "Public Properties"
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return CType(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property
#End Region

#Region "Public constructor and destructor"

    Public Sub New()

        ' Initial
        InitializeComponent()
    End Sub

#End Region

#Region "Events"
    Private Sub FixedClassificationEditorView_Initialized(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Initialized
        ' Each time WPF raises Initialized for this control, an informational entry goes to the
        ' System.Diagnostics trace listeners.
        Trace.TraceInformation("FixedClassificationEditorView_Initialized")
    End Sub
#End Region
End Class

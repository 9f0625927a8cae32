Imports System.Windows
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik

''' <summary>
''' Declared as the view for ProjectVariableUserInterfacePresenter, in light and dark themes.
''' </summary>
<Represents(GetType(ProjectVariableUserInterfacePresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class ProjectVariableUserInterfaceView2
    Implements IView

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ProjectVariableUserInterfaceView2"/> class.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

#Region "Properties"
    ''' <summary>
    ''' Gets or sets the presenter for this view.
    ''' </summary>
    ''' <value>The presenter for this view.</value>
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DirectCast(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Handles the Loaded event for this control; forces all nested DockingAdapters
    ''' into narrow mode.
    ''' </summary>
    Private Sub ProjectVariableUserInterfaceView2_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Runs on Loaded because the visual tree is built by then; adapters added later are not
        ' touched.
        ForceNarrowMode(Me)
    End Sub

    ''' <summary>
    ''' Traverses the visual tree rooted at <paramref name="parent"/> and sets
    ''' ForceNarrow = True on every <see cref="DockingAdapter"/> found.
    ''' </summary>
    Private Shared Sub ForceNarrowMode(parent As DependencyObject)
        ' Depth-first walk over the visual children; a node with zero children ends that branch.
        Dim count As Integer = System.Windows.Media.VisualTreeHelper.GetChildrenCount(parent)
        For i As Integer = 0 To count - 1
            Dim child = System.Windows.Media.VisualTreeHelper.GetChild(parent, i)
            If TypeOf child Is DockingAdapter Then
                DirectCast(child, DockingAdapter).ForceNarrow = True
            End If
            ' Recurse even below a DockingAdapter so adapters nested inside it are forced narrow
            ' too.
            ForceNarrowMode(child)
        Next
    End Sub

End Class

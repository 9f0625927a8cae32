Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows.Data
Imports System.Xml.Linq
Imports SolbeLia.ObveVik.Profile
Imports SolbeLia.ObveVik.Profile.Data
Imports SolbeLia.Library.Resources

#Region "Imports"

#End Region

#Region "Types"

'''	<summary>
'''	Interaction logic for SqlNumberGeneratorPropertiesControl.xaml
'''	</summary>
Public Partial Class SqlNumberGeneratorPropertiesControl : Inherits UserControl

#Region "Construction"
    '''	<summary>
    '''	Initializes a new instance.
    '''	</summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Returns the controller stored under the key "Controller" in this control's own
    ''' resources. A resource of any other type makes the cast throw.
    ''' </summary>
    Public ReadOnly Property Controller() As NumberGeneratorController
        Get
            Return CType(Me.Resources("Controller"), NumberGeneratorController)
        End Get
    End Property
#End Region

#Region "Methods"

#Region "Override"
    '''	<summary>
    '''	Invokes the <see cref="FrameworkElement.DataContextChanged"/> event
    '''	when the <see cref="FrameworkElement.DataContext"/> dependency property
    '''	value changes.
    '''	</summary>
    ''' <param name="e">The event information.</param>
    Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)

        ' Call the base implementation.
        MyBase.OnPropertyChanged(e)

    End Sub
#End Region

    Private Sub SqlNumberGeneratorPropertiesControl_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Maintain a binding between the NumberGeneratorElementClass represented by this view and the
        ' SqlNumberGeneratorController used by this view.
        Dim binding As Binding = New Binding("DataContext.SelectedItem")
        ' The source is this control, so the path is resolved against its current DataContext.
        ' The controller keeps following later changes to the DataContext or to its
        ' SelectedItem.
        binding.Source = Me
        BindingOperations.SetBinding(Controller, NumberGeneratorController.SourceElementProperty, binding)

        ' Make sure the SQL connection associated with this control's model is opened.
        Dim editor As ProfileEditor = TryCast(DataContext, ProfileEditor)
        ' Nothing is opened when the data context is not a ProfileEditor or nothing is
        ' selected.
        If editor IsNot Nothing AndAlso editor.SelectedItem IsNot Nothing Then

            ' The connection opens only when both ConnectionString and CounterName are
            ' non-empty. The selected item is expected to carry both attributes.
            If Not String.IsNullOrEmpty(editor.SelectedItem.Attribute(XName.Get("ConnectionString")).Value) AndAlso
                    Not String.IsNullOrEmpty(editor.SelectedItem.Attribute(XName.Get("CounterName")).Value) Then

                ' Open the connection.
                Controller.OpenConnection()

            End If

        End If


    End Sub

    ''' <summary>
    ''' This handler is wired through DataContextChanged in the XAML. It runs on every change of
    ''' data context and closes a connection Loaded may have opened. It never opens one for the
    ''' new context.
    ''' </summary>
    Private Sub SqlNumberGeneratorPropertiesControl_DataContextChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)


        ' Make sure the SQL connection associated to the data context is closed.
        If Controller IsNot Nothing Then
            If Controller.DatabaseExists Then
                Controller.CloseConnection()
            End If
        End If


    End Sub

#End Region

End Class

#End Region

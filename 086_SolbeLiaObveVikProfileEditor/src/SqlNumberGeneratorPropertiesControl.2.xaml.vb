#Region "Imports"
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows.Data
Imports System.Xml.Linq
Imports SolbeLia.ObveVik.Profile
Imports SolbeLia.Library.Settings
Imports SolbeLia.ObveVik.Profile.NumberSeries
Imports SolbeLia.ObveVik.Profile.Data
Imports SolbeLia.Library.Resources

#End Region

#Region "Types"

'''	<summary>
'''	Interaction logic for XmlNumberGeneratorPropertiesControl.xaml
'''	</summary>
Partial Public Class XmlNumberGeneratorPropertiesControl : Inherits UserControl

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
    ''' Returns the controller stored under the key "Controller" in this control's resources. A
    ''' resource of any other type makes the cast throw.
    ''' </summary>
    Public ReadOnly Property Controller() As XmlNumberGeneratorController
        Get
            Return CType(Me.Resources("Controller"), XmlNumberGeneratorController)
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

    Private Sub XmlNumberGeneratorPropertiesControl_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Maintain a binding between the NumberGeneratorElementClass represented by this view and the
        ' XmlNumberGeneratorController used by this view.
        Dim binding As Binding = New Binding("DataContext.SelectedItem")
        binding.Source = Me
        ' The binding is set on every Loaded and replaces any earlier one on the controller.
        BindingOperations.SetBinding(Controller, XmlNumberGeneratorController.SourceElementProperty, binding)

        Dim editor As ProfileEditor = TryCast(DataContext, ProfileEditor)
        ' When the data context is a ProfileEditor, its Profile must be a VersionedXmlDocument.
        ' Counter files default to that profile's directory.
        If editor IsNot Nothing Then
            Controller.DefaultDirectoryName = CType(editor.Profile, SolbeLia.Library.Xml.VersionedXmlDocument).DirectoryName
        End If

    End Sub

    Private Sub CountersGrid_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        ' The selected row becomes the counter offered for removal, and with no selection it
        ' is reset to Nothing. Rows must be XElements, or the cast throws.
        Controller.RemovableCounter = CType(CountersGrid.SelectedItem, XElement)
    End Sub

#End Region

End Class

#End Region

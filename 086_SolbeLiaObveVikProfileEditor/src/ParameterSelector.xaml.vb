' A WPF user control that lists parameter definitions from the editor's profile for a combo box.
' SelectedItem is bound to the DataContext's SelectedItem, and each change rebuilds Parameters
' through UpdateParameters. ParameterType and ExceptParentParameter are plain CLR properties, so
' setting them refreshes nothing by itself. They are read on the next selection change.
Imports System.Windows
Imports System.Windows.Data
Imports SolbeLia.ObveVik.Profile
Imports System.Collections
Imports System.Xml.Linq

Partial Public Class ParameterSelector
    Inherits System.Windows.Controls.UserControl

    Private _parameterType As String
    ''' <summary>
    ''' When True, the element currently selected in the editor is left out of the list.
    ''' </summary>
    Private _exceptParentParameter As Boolean = False

    Public Shared ReadOnly ParametersProperty As DependencyProperty = DependencyProperty.Register("Parameters", GetType(IEnumerable), GetType(ParameterSelector), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly SelectedItemProperty As DependencyProperty = DependencyProperty.Register("SelectedItem", GetType(XElement), GetType(ParameterSelector), New FrameworkPropertyMetadata(Nothing))
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim SelectedItemBinding As New Binding("DataContext.SelectedItem")

        SelectedItemBinding.Source = Me

        SetBinding(SelectedItemProperty, SelectedItemBinding)
    End Sub

    Public ReadOnly Property Editor() As ProfileEditor
        Get
            Return TryCast(DataContext, ProfileEditor)
        End Get
    End Property

    Public ReadOnly Property Parameters As IEnumerable
        Get
            Return GetValue(ParametersProperty)
        End Get
    End Property

    Public ReadOnly Property SelectedItem() As XElement
        Get
            Return GetValue(SelectedItemProperty)
        End Get
    End Property

    Public Property ParameterType As String
        Get
            Return _parameterType
        End Get
        Set(value As String)
            _parameterType = value
        End Set
    End Property

    Public Property ExceptParentParameter As Boolean
        Get
            Return _exceptParentParameter
        End Get
        Set(value As Boolean)
            _exceptParentParameter = value
        End Set
    End Property

    Protected Overrides Sub OnPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)

        If e.Property Is SelectedItemProperty Then
            UpdateParameters()
        End If
    End Sub

    Public Sub Clear()
        ' Index 0 is the blank entry that UpdateParameters inserts, so this resets the choice to
        ' "none". It relies on the list having been built.
        ItemComboBox.SelectedIndex = 0
    End Sub

    Private Sub UpdateParameters()
        Dim ParameterName As XName

        With XNamespace.Get("http://www.solbelia.com/Schemas/Cad/ParameterDefinition.1.1.0.xsd")
            ParameterName = .GetName("ParameterDefinition")
        End With

        Dim ParameterTypeName As XName
        Dim NameName As XName
        Dim IdName As XName

        With XNamespace.Get("")
            ParameterTypeName = .GetName("ParameterType")

            NameName = .GetName("Name")

            IdName = .GetName("Id")
        End With

        If Editor Is Nothing Then
            ' Without an editor, Parameters becomes Nothing rather than a list with only the blank
            ' entry.
            SetValue(ParametersProperty, Nothing)
        Else
            Dim AllParameters As IEnumerable(Of XElement)

            AllParameters = From e In Editor.Profile.ParameterDefinitions.Descendants(ParameterName)

            Dim ParameterElements As IEnumerable(Of XElement) = AllParameters

            ' An empty or unset ParameterType means no filter is applied. Otherwise, only
            ' definitions whose ParameterType attribute matches exactly are kept.
            If Not String.IsNullOrEmpty(ParameterType) Then
                ParameterElements = From e In AllParameters Where e.AttributeValue(ParameterTypeName) = ParameterType
            End If

            If ExceptParentParameter And (Editor.SelectedItem IsNot Nothing) Then
                ' Except removes the selected element itself from the sequence, so a definition
                ' cannot be offered as a choice for its own entry.
                ParameterElements = Enumerable.Except(ParameterElements, {Editor.SelectedItem})
            End If

            ' The display text joins the parent's Name and the element's Name, for example
            ' "Geometry / Width". The Id is taken from the definition element itself.
            Dim ParameterList = (From e In ParameterElements Select New With {.Name = String.Format("{0} / {1}", e.Parent.AttributeValue(NameName), e.AttributeValue(NameName)), .Id = e.AttributeValue(IdName)}).ToList()
            ParameterList.Insert(0, New With {.Name = String.Empty, .Id = String.Empty})

            SetValue(ParametersProperty, ParameterList)
        End If
    End Sub
End Class

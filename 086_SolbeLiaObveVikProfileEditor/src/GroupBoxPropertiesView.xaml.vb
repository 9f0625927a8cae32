' Exposes the parameter definition groups of the profile behind the current data context as a
' read-only Groups dependency property for binding. Each time DataContext changes, UpdateGroups
' rebuilds Groups from the ParameterDefinitionGroup elements of the editor's profile, or sets it
' to Nothing when there is no editor.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Xml.Linq

Public Class GroupBoxPropertiesView

    Public ReadOnly Property Editor As ProfileEditor
        Get
            Return DirectCast(Me.DataContext, ProfileEditor)
        End Get
    End Property

    Public Shared ReadOnly GroupsProperty As DependencyProperty =
        DependencyProperty.Register("Groups", GetType(IEnumerable), GetType(GroupBoxPropertiesView), New FrameworkPropertyMetadata(Nothing))

    Public ReadOnly Property Groups As IEnumerable
        Get
            Return DirectCast(GetValue(GroupsProperty), IEnumerable)
        End Get
    End Property


    Protected Overrides Sub OnPropertyChanged(e As System.Windows.DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)

        If e.Property Is DataContextProperty Then
            UpdateGroups()
        End If
    End Sub

    Private Sub UpdateGroups()

        ' Group elements are matched in this schema namespace, while Name and Id are read as plain
        ' attributes on each element.
        Const UI_NS As String = "http://www.solbelia.com/Schemas/ObveVik/Profile.5.10.0.xsd"

        Dim NSUi As XNamespace = XNamespace.Get(UI_NS)
        Dim groupElemName As XName = NSUi.GetName("ParameterDefinitionGroup")

        Dim ns As XNamespace = XNamespace.Get("")
        Dim nameNode As XName = ns.GetName("Name")
        Dim idNode As XName = ns.GetName("Id")

        If Editor Is Nothing Then
            SetValue(GroupsProperty, Nothing)
        Else

            ' get all parameter group definitions
            Dim elems = From elem In Editor.Profile.ParameterDefinitions.Descendants(groupElemName)
            ' The query is deferred, so it runs whenever a binding enumerates Groups; each item's
            ' Name or Id is Nothing when that attribute is absent.
            Dim pairs = From elem In elems Select New With {.Name = My.InternalXmlHelper.AttributeValue(elem, nameNode),
                                                            .Id = My.InternalXmlHelper.AttributeValue(elem, idNode)}

            SetValue(GroupsProperty, pairs)
        End If
    End Sub


End Class

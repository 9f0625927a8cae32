Imports System.Collections

''' <summary>
''' A group of rows of a <see cref="TableViewGridView"/>: the items it groups, the image of its
''' header and whether every row has an image of its own.
''' </summary>
Public Class TableViewGroup
    Inherits DependencyObject

    Public Shared ReadOnly ItemsSourceProperty As DependencyProperty =
        DependencyProperty.Register("ItemsSource", GetType(IEnumerable), GetType(TableViewGroup))

    Public Shared ReadOnly ItemsProperty As DependencyProperty =
        DependencyProperty.Register("Items", GetType(IEnumerable), GetType(TableViewGroup))

    Public Shared ReadOnly ProjectProperty As DependencyProperty =
        DependencyProperty.Register("Project", GetType(String), GetType(TableViewGroup))

    Public Shared ReadOnly ImageHasUniqueSourceProperty As DependencyProperty =
        DependencyProperty.Register("ImageHasUniqueSource", GetType(Boolean), GetType(TableViewGroup))

    Public Property ItemsSource As IEnumerable
        Get
            Return CType(GetValue(ItemsSourceProperty), IEnumerable)
        End Get
        Set(value As IEnumerable)
            SetValue(ItemsSourceProperty, value)
        End Set
    End Property

    Public Property Items As IEnumerable
        Get
            Return CType(GetValue(ItemsProperty), IEnumerable)
        End Get
        Set(value As IEnumerable)
            SetValue(ItemsProperty, value)
        End Set
    End Property

    ''' <summary>The image of the group's header (an application resource path).</summary>
    Public Property Project As String
        Get
            Return CStr(GetValue(ProjectProperty))
        End Get
        Set(value As String)
            SetValue(ProjectProperty, value)
        End Set
    End Property

    Public Property ImageHasUniqueSource As Boolean
        Get
            Return CBool(GetValue(ImageHasUniqueSourceProperty))
        End Get
        Set(value As Boolean)
            SetValue(ImageHasUniqueSourceProperty, value)
        End Set
    End Property

End Class

''' <summary>
''' The name of the column a <see cref="TableViewGroup"/> groups by (one of
''' <see cref="ConfigurationColumnNames"/>).
''' </summary>
Public NotInheritable Class TableViewGroupExpander

    Private Sub New()
    End Sub

    Public Shared ReadOnly NameProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("Name", GetType(String), GetType(TableViewGroupExpander))

    Public Shared Function GetName(element As DependencyObject) As String
        Return CStr(element.GetValue(NameProperty))
    End Function

    Public Shared Sub SetName(element As DependencyObject, value As String)
        element.SetValue(NameProperty, value)
    End Sub

End Class

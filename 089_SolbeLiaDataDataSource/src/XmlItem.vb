' Presents an XElement tree as hierarchical items for WPF views. Each item holds its Source
' element and a display Name. Children walks the direct child elements of Source named Category or
' Item and wraps each in a new XmlItem, so the tree unfolds one level per read. Data is a
' dependency property whose accessors move to the object's dispatcher thread when called from
' another thread.
Imports System.Windows
Imports System.Windows.Threading
Imports System.Xml.Linq

Public Class XmlItem : Inherits DependencyObject : Implements IHierarchicalDataItem

    Public Shared ReadOnly DataProperty As DependencyProperty = DependencyProperty.Register("Data", GetType(XElement), GetType(XmlItem), New FrameworkPropertyMetadata())

    Private _children As HierarchicalDataItemCollection

    Public Sub New()

    End Sub


    Private _source As XElement
    Public Property Source As XElement
        Get
            Return _source
        End Get
        Set(value As XElement)
            _source = value
        End Set
    End Property

    Public Property Data As XElement
        Get
            Return Me.GetData()
        End Get
        Set(value As XElement)
            Me.SetData(value)
        End Set
    End Property

    Private Function GetData() As XElement
        ' On another thread, the call is run again synchronously on the dispatcher, where
        ' CheckAccess succeeds and the value is read directly.
        If Me.CheckAccess() Then
            Return DirectCast(Me.GetValue(XmlItem.DataProperty), XElement)
        Else
            Return DirectCast(Me.Dispatcher.Invoke(DispatcherPriority.Normal, New Func(Of XElement)(AddressOf GetData)), XElement)
        End If
    End Function

    Private Sub SetData(value As XElement)
        If Me.CheckAccess() Then
            Me.SetValue(XmlItem.DataProperty, value)
        Else
            Me.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Of XElement)(AddressOf SetData), value)
        End If
    End Sub

    Private _name As String
    Public Property Name As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
        End Set
    End Property

    Public Overridable ReadOnly Property Children As HierarchicalDataItemCollection Implements IHierarchicalDataItem.Children
        Get

            Dim ns As XNamespace = XNamespace.Get("")
            Dim elementNameName As XName = ns.GetName("Data")

            ' Get the source categories
            Dim items As New HierarchicalDataItemCollection()
            ' Source must be set first. The list is rebuilt on every read, so items returned
            ' earlier are not reused.
            For Each cx In _source.Elements()
                ' Check the element type
                If cx.Name = XName.Get("Category") Or cx.Name = XName.Get("Item") Then
                    Dim citem = New XmlItem()
                    ' Each Category or Item element needs a Name attribute, which becomes the
                    ' child's display name.
                    citem.Name = cx.Attribute(XName.Get("Name")).Value
                    citem.Source = cx
                    Select Case cx.Name
                        Case XName.Get("Item")
                            ' Only Item elements get Data, taken from their first child element
                            ' named Data with no namespace. Category elements leave Data unset.
                            If cx.Elements(elementNameName).Count > 0 Then
                                citem.Data = cx.Elements(elementNameName)(0)
                            End If
                    End Select
                    items.Add(citem)
                End If
            Next

            Return items
        End Get
    End Property

End Class

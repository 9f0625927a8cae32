' Builds a tree of named nodes from an XML element, exposing its Category and Item children as
' further XmlItems for hierarchical binding. Data is a dependency property whose accessors marshal
' onto the object's dispatcher thread when called from another thread, so it can be read or set
' from any thread.
Imports System.Windows
Imports System.Windows.Threading
Imports System.Xml.Linq

Public Class XmlItem
    Inherits DependencyObject
    Implements IHierarchicalDataItem

#Region " Attributes "

    Private _source As XElement
    Private _children As HierarchicalDataItemCollection


#End Region

#Region " Properties "

    Public Property Source As XElement
        Get
            Return Me._source
        End Get
        Set(value As XElement)
            Me._source = value
        End Set
    End Property

    Public Shared ReadOnly DataProperty As DependencyProperty = DependencyProperty.Register("Data", GetType(XElement), GetType(XmlItem), New FrameworkPropertyMetadata(Nothing))

    Public Property Data As XElement
        Get
            Return Me.GetData()
        End Get
        Set(value As XElement)
            Me.SetData(value)
        End Set
    End Property

    Private Function GetData() As XElement
        ' Off the owning thread, Dispatcher.Invoke blocks the caller and re-runs this method on
        ' the dispatcher thread, where CheckAccess passes.
        If CheckAccess() Then
            Return GetValue(DataProperty)
        Else
            Return Dispatcher.Invoke(DispatcherPriority.Normal, New Func(Of XElement)(AddressOf GetData))
        End If
    End Function

    Private Sub SetData(value As XElement)
        If CheckAccess() Then
            SetValue(DataProperty, value)
        Else
            Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Of XElement)(AddressOf SetData), value)
        End If
    End Sub

    Private _name As String


    Public Property Name As String
        Get
            Return Me._name
        End Get
        Set(value As String)
            Me._name = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a new collection on every read, so Source must be set first, and changes to the XML
    ''' show up on the next read.
    ''' </summary>
    Public Overridable ReadOnly Property Children As HierarchicalDataItemCollection Implements IHierarchicalDataItem.Children

        Get
            Dim xmlNs As XNamespace = ""
            Dim dataTag As XName = xmlNs.GetName("Data")

            Dim childItems As HierarchicalDataItemCollection

            childItems = New HierarchicalDataItemCollection()

            For Each node In Me._source.Elements

                ' Only direct children named Category or Item with no namespace are kept, and each
                ' is expected to carry a Name attribute.
                If node.Name = "Category" Or _
                    node.Name = "Item" Then
                    Dim item = New XmlItem

                    item.Name = node.Attribute(XName.Get("Name")).Value
                    item.Source = node


                    ' Resolve Data reference
                    Select Case node.Name
                        Case "Item"
                            ' Only Item elements get Data, taken from their first unqualified Data
                            ' child. Category items leave Data at its default of Nothing.
                            If node.Elements(dataTag).Count > 0 Then
                                item.Data = node.Elements(dataTag)(0)
                            End If

                    End Select

                    childItems.Add(item)
                End If

            Next

            Return childItems

        End Get
    End Property


#End Region

End Class

' A BindingList that supports sorting by a property and describes its item properties to data
' binding through ITypedList. ApplySortCore, reached through the base class's ApplySort, sorts the
' inner list in place with the comparer from CreateComparer (a PropertyComparer by default). It
' then records the sorted flag and raises a Reset change so bound views reload. The property
' descriptors of T are cached at construction by UpdateItemProperties and handed to binders when
' no list accessors are given. Calling UpdateItemProperties again refreshes the cache and raises
' PropertyDescriptorsChanged.
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace ComponentModel
<Serializable()> _
Public Class SortableBindingList(Of T)
    Inherits BindingList(Of T)
    Implements ITypedList

    Private _isSorted As Boolean
    ''' <summary>
    ''' This cache is not carried through serialization, so a deserialized list holds Nothing here
    ''' until UpdateItemProperties is called.
    ''' </summary>
    <NonSerialized()> _
    Private _propertyDescriptors As PropertyDescriptorCollection

    Public Sub New()
        UpdateItemProperties()
    End Sub
#Region "Sorting"
    Protected Overrides ReadOnly Property SupportsSortingCore As Boolean
        Get
            Return True
        End Get
    End Property
    Protected Overrides ReadOnly Property IsSortedCore As Boolean
        Get
            Return _isSorted
        End Get
    End Property
    ''' <summary>
    ''' Only the flag is cleared; the items keep their sorted order.
    ''' </summary>
    Protected Overrides Sub RemoveSortCore()
        _isSorted = False
    End Sub
    Protected Overrides Sub ApplySortCore( _
                            ByVal [Property] As System.ComponentModel.PropertyDescriptor, _
                            ByVal Direction As System.ComponentModel.ListSortDirection)
        ' The conversion works because the default BindingList constructor backs Items with a
        ' List(Of T).
        Dim List As List(Of T) = Items
        If List Is Nothing Then
            _isSorted = False
        Else
            Dim Comparer As IComparer(Of T) = CreateComparer([Property], Direction)
            ' List.Sort is not stable, so items with equal property values may change their
            ' relative order.
            List.Sort(Comparer)
            _isSorted = True
        End If

        ' Sorting moves items without per-item notifications, so a Reset with index -1 tells
        ' binders to reload everything; it is raised even when nothing was sorted.
        OnListChanged(New ListChangedEventArgs(ListChangedType.Reset, -1))
    End Sub
    Protected Overridable Function CreateComparer( _
                                    ByVal [Property] As System.ComponentModel.PropertyDescriptor, _
                                    ByVal Direction As System.ComponentModel.ListSortDirection) As IComparer(Of T)
        Return New Collections.Generic.PropertyComparer(Of T)([Property], Direction)
    End Function
#End Region

#Region "ITypedList Members"
    Public Function GetItemProperties( _
                        ByVal listAccessors() As System.ComponentModel.PropertyDescriptor) As PropertyDescriptorCollection Implements ITypedList.GetItemProperties
        Return GetItemPropertiesCore(listAccessors)
    End Function
    Public Function GetListName( _
                ByVal listAccessors() As System.ComponentModel.PropertyDescriptor) As String Implements ITypedList.GetListName
        Return GetListNameCore(listAccessors)
    End Function

#Region "Supporting Members"
    Public Sub UpdateItemProperties()
        _propertyDescriptors = GetPropertyDescriptors()
        OnPropertyDescriptorsChanged(EventArgs.Empty)
    End Sub
    Protected Overridable Function GetListNameCore( _
                                ByVal ListAccessors() As PropertyDescriptor) As String
        ' The list name is the simple name of T, without its namespace.
        Return GetType(T).Name
    End Function
    Protected Overridable Function GetItemPropertiesCore( _
                                    ByVal ListAccessors() As System.ComponentModel.PropertyDescriptor) As PropertyDescriptorCollection
        Dim PropertyDescriptorCollection As PropertyDescriptorCollection = Nothing
        ' With no accessors, binding asks for T's own properties, served from the cache; otherwise
        ' the last accessor's property type, the nested list being bound, is resolved by
        ' ListBindingHelper.
        If ListAccessors Is Nothing OrElse ListAccessors.Length = 0 Then
            PropertyDescriptorCollection = PropertyDescriptors
        Else
            PropertyDescriptorCollection = ListBindingHelper.GetListItemProperties(ListAccessors(ListAccessors.Length - 1).PropertyType, ListAccessors)
        End If

        Return PropertyDescriptorCollection

    End Function
    Public Delegate Sub PropertyDescriptorsChandedHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Event PropertyDescriptorsChanged As EventHandler
    Protected Sub OnPropertyDescriptorsChanged(ByVal e As EventArgs)
        RaiseEvent PropertyDescriptorsChanged(Me, e)
    End Sub
    Protected ReadOnly Property PropertyDescriptors() As PropertyDescriptorCollection
        Get
            Return _propertyDescriptors
        End Get
    End Property
#End Region
    Protected Overridable Function GetPropertyDescriptors() As PropertyDescriptorCollection
        Dim PropertyDescriptors As PropertyDescriptorCollection = _
                System.ComponentModel.TypeDescriptor.GetProperties(GetType(T))
        ' Sort with no arguments orders the descriptors by property name, so binders receive them
        ' alphabetically.
        PropertyDescriptors.Sort()
        Return PropertyDescriptors
    End Function
#End Region

End Class
End Namespace

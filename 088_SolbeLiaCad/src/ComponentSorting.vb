' Orders components by a value that a WPF binding reads from each one, ascending or descending.
' GetValue builds a SortHelper element per component, makes the component its DataContext and
' binds its Value property with the shared binding, so the binding path picks the sort key. In any
' mode other than Normal, components with different parents are first lifted to their ancestors
' just below the lowest common ancestor, so whole subtrees sort together.
Imports System.Windows
Imports SolbeLia.EnterpriseLibrary.ExceptionHandling
Public Class ComponentComparer
    Implements System.Collections.Generic.IComparer(Of Component)
    Private _sortMode As ComponentComparerSortMode
    Private _sortBinding As System.Windows.Data.Binding
    Private _sortDirection As System.ComponentModel.ListSortDirection

    Public Sub New(ByVal sortBinding As System.Windows.Data.Binding, ByVal sortDirection As System.ComponentModel.ListSortDirection, ByVal sortMode As ComponentComparerSortMode)
        _sortBinding = sortBinding
        _sortDirection = sortDirection
        _sortMode = sortMode
    End Sub
    Public Function Compare(ByVal x As Component, ByVal y As Component) As Integer Implements System.Collections.Generic.IComparer(Of Component).Compare
        Dim cmp As Integer
        Dim xvalue As Object
        Dim yvalue As Object
        Dim xa As Component
        Dim ya As Component
        ' Worked case outside Normal mode: x at A/B/C and y at A/D have different parents, so x is
        ' lifted to B while y stays D, and B is compared with D; x = B with its child y = C
        ' resolves both to B, so they compare equal.
        If _sortMode = ComponentComparerSortMode.Normal Or x.ParentComponent Is y.ParentComponent Then
            xvalue = GetValue(x)
            yvalue = GetValue(y)
        Else
            xa = FindCommonAncestor(x, y)
            ya = FindCommonAncestor(y, x)
            xvalue = GetValue(xa)
            yvalue = GetValue(ya)
        End If

        ' A direction other than the two enum members leaves cmp at 0, so every pair would compare
        ' equal.
        Select Case _sortDirection
            Case ComponentModel.ListSortDirection.Ascending
                cmp = Compare(xvalue, yvalue)
            Case ComponentModel.ListSortDirection.Descending
                cmp = Compare(yvalue, xvalue)
        End Select

        Return cmp
    End Function

    ''' <summary>
    ''' Uses x's own IComparable when it has one; otherwise Comparer.Default decides, which puts
    ''' Nothing before any non-null value and throws ArgumentException when neither value is
    ''' comparable.
    ''' </summary>
    Private Function Compare(ByVal x As Object, ByVal y As Object) As Integer
        Dim cmpr As IComparable
        cmpr = TryCast(x, IComparable)

        If cmpr Is Nothing Then
            Return Collections.Comparer.Default.Compare(x, y)

        Else
            Return cmpr.CompareTo(y)
        End If
    End Function

    Private Function GetValue(ByVal obj As Component) As Object
        ' A new element per call re-evaluates the binding for every comparison; creating a
        ' FrameworkElement requires an STA thread.
        Dim sortHelper As New SortHelper(obj, _sortBinding)
        Return sortHelper.Value
    End Function

    ''' <summary>
    ''' Climbs from x until the next parent up also has y among its descendants, returning the
    ''' ancestor of x one level below the lowest common ancestor, or x's topmost ancestor when no
    ''' ancestor contains y.
    ''' </summary>
    Private Function FindCommonAncestor(ByVal x As Component, ByVal y As Component) As Component
        Dim parent As Component

        parent = x
        Try
            Do While (Not parent.ParentComponent Is Nothing AndAlso Not IsDescendantOf(y, parent.ParentComponent))
                parent = parent.ParentComponent
            Loop
        Catch ex As StackOverflowException
            ExceptionManager.HandleException(ex, "LogOnly")
        End Try
        Return parent
    End Function

    ''' <summary>
    ''' Nothing here means the climb reached the top, giving False; otherwise membership in the full
    ''' descendant list decides.
    ''' </summary>
    Private Function IsDescendantOf(ByVal child As Component, ByVal proposedParent As Component) As Boolean
        Dim result As Boolean
        Dim allChildren As List(Of Component)

        If proposedParent Is Nothing Then
            result = False
        Else
            allChildren = GetAllChildren(proposedParent)
            result = allChildren.Contains(child)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Collects every descendant of c, excluding c itself, by recursing through ChildComponents; a
    ''' leaf yields an empty list.
    ''' </summary>
    Private Function GetAllChildren(ByVal c As Component) As List(Of Component)
        Dim result As New List(Of Component)
        result.AddRange(c.ChildComponents)
        For Each childComponent As Component In c.ChildComponents
            result.AddRange(GetAllChildren(childComponent))
        Next
        Return result
    End Function
End Class

''' <summary>
''' Hosts a single Value dependency property so a Binding can be evaluated against any source object
''' outside a visual tree.
''' </summary>
Public Class SortHelper
    Inherits FrameworkElement
    Private _source As Object
    Private _binding As System.Windows.Data.Binding

    Public Shared ReadOnly ValueProperty As DependencyProperty =
                    DependencyProperty.Register("Value", GetType(Object), GetType(SortHelper),
                                                New FrameworkPropertyMetadata(Nothing))

    Friend Sub New(ByVal source As Object, ByVal binding As System.Windows.Data.Binding)
        MyBase.New()
        ' DataContext is set before binding so a binding without its own source resolves its path
        ' against the component.
        DataContext = source
        SetBinding(ValueProperty, binding)
    End Sub
    Public ReadOnly Property Value() As Object
        Get
            Return Me.GetValue(ValueProperty)
        End Get
    End Property
End Class

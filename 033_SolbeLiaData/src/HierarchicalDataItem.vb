' Wraps either one DataView row or one group key as a tree node whose children are computed on
' first access from the same DataView. The constructor used sets the mode. Group items hold a key
' and no row, flat row items hold only display and value refs, and tree items also hold id and
' parent refs. Child items copy every ref from their parent, so a whole tree shares one
' configuration.
Imports System.ComponentModel
Imports System.Data
Imports System.Linq

Public Class HierarchicalDataItem
    Implements IHierarchicalDataItem

#Region " Attributes "

    Private _dataView As System.Data.DataView
    Private _groupKey As Object
    Private _idColumnRef As String
    Private _groupColumnRef As String
    Private _parentColumnRef As String
    Private _displayMemberColumnRef As String
    Private _valueColumnRef As String

    Private _parent As HierarchicalDataItem
    Private _children As HierarchicalDataItemCollection

#End Region
#Region " Constructors "

    ''' <summary>
    ''' This is a group node with no row, so Name returns the key and Value returns Nothing.
    ''' </summary>
    Friend Sub New(ByVal view As DataView, groupKey As Object, groupColumnRef As String, ByVal displayMemberColumnRef As String, ByVal valueColumnRef As String)
        Me._dataView = view
        Me._groupKey = groupKey
        Me._groupColumnRef = groupColumnRef
        Me._displayMemberColumnRef = displayMemberColumnRef
        Me._valueColumnRef = valueColumnRef
    End Sub

    Friend Sub New(ByVal dataRow As DataRowView, ByVal displayMemberColumnRef As String, ByVal valueColumnRef As String)
        Me._row = dataRow
        Me._dataView = dataRow.DataView
        Me._displayMemberColumnRef = displayMemberColumnRef
        Me._valueColumnRef = valueColumnRef
    End Sub

    Friend Sub New(ByVal dataRow As DataRowView, ByVal idColumnRef As String, ByVal parentColumnRef As String, ByVal displayMemberColumnRef As String, ByVal valueColumnRef As String)
        Me._row = dataRow
        Me._dataView = dataRow.DataView
        Me._idColumnRef = idColumnRef
        Me._parentColumnRef = parentColumnRef
        Me._displayMemberColumnRef = displayMemberColumnRef
        Me._valueColumnRef = valueColumnRef
    End Sub


    ''' <summary>
    ''' This is a child node whose column refs are copied from the parent. A tree built from a root
    ''' therefore keeps resolving deeper levels with the same id and parent columns.
    ''' </summary>
    Friend Sub New(ByVal parent As HierarchicalDataItem, ByVal dataRow As DataRowView)
        Me._parent = parent
        Me._row = dataRow
        Me._dataView = dataRow.DataView
        Me._groupColumnRef = Me._parent._groupColumnRef
        Me._idColumnRef = Me._parent._idColumnRef
        Me._parentColumnRef = Me._parent._parentColumnRef
        Me._displayMemberColumnRef = Me._parent._displayMemberColumnRef
        Me._valueColumnRef = Me._parent._valueColumnRef
    End Sub

#End Region
#Region " Properties "

    Public ReadOnly Property Children As HierarchicalDataItemCollection Implements IHierarchicalDataItem.Children

        Get

            ' Children are built once and cached, so later changes to the view are not reflected
            ' in an already resolved list.
            If Me._children Is Nothing Then

                Me.ResolveChildren()

            End If

            Return Me._children

        End Get

    End Property

    ''' <summary>
    ''' Reading this forces child resolution, which costs a full scan of the view the first time.
    ''' </summary>
    Public ReadOnly Property HasChildren As Boolean
        Get
            Return Me.Children.Count > 0
        End Get
    End Property


    Private _row As DataRowView

    Public ReadOnly Property Row As DataRowView
        Get
            Return Me._row
        End Get
    End Property



    Public ReadOnly Property Name As Object

        Get

            If Me._row Is Nothing Then
                Return Me._groupKey
            Else
                If String.IsNullOrEmpty(_displayMemberColumnRef) Then
                    Return Nothing
                Else
                    Return Me._row.Item(_displayMemberColumnRef)
                End If
            End If

        End Get

    End Property

    Public ReadOnly Property Value As Object

        Get

            If Me._row Is Nothing Then
                Return Nothing
            Else
                If String.IsNullOrEmpty(Me._valueColumnRef) Then
                    Return Nothing
                Else
                    Return Me._row.Item(Me._valueColumnRef)
                End If
            End If

        End Get

    End Property


#End Region
#Region " Methods "

    Private Sub ResolveChildren()

        Me._children = New HierarchicalDataItemCollection()

        ' The id and parent refs are checked first. Group items never have them, so the row-based
        ' branch, which reads _row, is not reached for a node without a row.
        If (Not String.IsNullOrEmpty(_idColumnRef) And Not String.IsNullOrEmpty(_parentColumnRef)) Then


            ' Matches by string form: a row whose id is 5 gets every row whose parent value
            ' converts to "5". DBNull parents are skipped before CStr is applied to them.
            Dim childItems = From DataRowView As DataRowView In Me._row.DataView
                                Where Not IsDBNull(DataRowView(_parentColumnRef)) AndAlso String.Equals(CStr(DataRowView(_parentColumnRef)), CStr(_row(_idColumnRef)))
                                Select New HierarchicalDataItem(Me, DataRowView)

            For Each child In childItems
                Me._children.Add(child)
            Next


        ElseIf Not String.IsNullOrEmpty(_groupColumnRef) Then

            ' Group members are rows whose group value equals the key. They are built as flat
            ' items, so they have no children of their own.
            Dim childRows = From DataRowView As DataRowView In Me._dataView
                            Where Not DataRowView(_groupColumnRef) Is Nothing AndAlso _groupKey.Equals(DataRowView(_groupColumnRef)) = True
                            Select DataRowView

            For Each childRow In childRows
                Me._children.Add(New HierarchicalDataItem(childRow, _displayMemberColumnRef, _valueColumnRef))
            Next

        End If

    End Sub


#End Region

End Class

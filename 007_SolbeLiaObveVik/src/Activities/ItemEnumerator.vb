' Defines a read-only value that pairs a result kind (start of an item, a child, or end of an
' item) with an item and its parent. Only code in this assembly can set its values; other code can
' only read them.
Namespace SolbeLia.ObveVik.Activities
Partial Public Class ItemEnumerator
    ''' <summary>
    ''' Read-only result; only code in this assembly can create one, with the type given first.
    ''' </summary>
    Public Structure ItemEnumeratorResult
        ''' <summary>
        ''' A default-initialised result can still exist outside this constructor; its Type is then
        ''' StartItem, the first enum member.
        ''' </summary>
        Friend Sub New(type As ResultType, item As Item, parent As Item)
            _item = item
            _parent = parent
            _type = type
        End Sub

        Public Enum ResultType
            StartItem
            Child
            EndItem
        End Enum

        ''' <summary>
        ''' The brackets are needed because Type is a reserved word in Visual Basic.
        ''' </summary>
        Public ReadOnly Property [Type] As ResultType
            Get
                Return _type
            End Get
        End Property

        Private ReadOnly _type As ResultType

        Public ReadOnly Property Parent As Item
            Get
                Return _parent
            End Get
        End Property

        Private ReadOnly _parent As Item

        Public ReadOnly Property Item As Item
            Get
                Return _item
            End Get
        End Property

        Private ReadOnly _item As Item
    End Structure
End Class
End Namespace

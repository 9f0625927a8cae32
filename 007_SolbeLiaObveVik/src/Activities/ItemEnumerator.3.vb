' Holds one enumerator result as a kind, an item and that item's parent, which the Friend
' constructor sets and read-only properties return.
Imports System.Activities
Imports System.Activities.Statements

Namespace SolbeLia.ObveVik.Activities
Partial Public Class ItemEnumerator

    Partial Public Structure ItemEnumeratorResult


        ''' <summary>
        ''' Constructs a new instance of <see cref="ItemEnumeratorResult"/>.
        ''' </summary>
        Friend Sub New(type As ItemEnumeratorResult.ResultType, item As Item, parent As Item)
            ' Arguments are stored as given, with no checks, and only code in the same assembly
            ' can build a result.
            _item = item
            _parent = parent
            _type = type
        End Sub


        Public ReadOnly Property Type As ItemEnumeratorResult.ResultType
            Get
                Return _type
            End Get
        End Property

        ''' <summary>
        ''' Has no setter, so Parent and Item stay as they were constructed.
        ''' </summary>
        Public ReadOnly Property Parent As Item
            Get
                Return _parent
            End Get
        End Property

        Public ReadOnly Property Item As Item
            Get
                Return _item
            End Get
        End Property

#Region "Private Members"
#End Region

    End Structure


End Class
End Namespace

' Flattens a bill-of-materials tree into one lazy sequence of start, component and end markers for
' a caller to walk. Components wraps the recursive walk of GetChildren between main-assembly
' markers. GetChildren brackets each expanded row, the root included, with sub-assembly markers.
' Rows are read only as the caller enumerates.
Namespace SolbeLia.ObveVik.Api
Public Class DocumentEnumerator

    Private _cw As ObveVik
    Private _topLevelOnly As Boolean
    Private _root As BomRow
    Private _enumerator As IEnumerator(Of DocumentEnumeratorResult)

    Public Enum DocumentEnumeratorResultType
        StartMainAssembly
        StartSubAssembly
        Component
        EndSubAssembly
        EndMainAssembly
    End Enum

    Public Class DocumentEnumeratorResult
        Public Property Type As DocumentEnumeratorResultType
        Public Property ParentRow As BomRow
        Public Property ChildRow As BomRow

        Public Overrides Function ToString() As String
            Select Case Type
                Case DocumentEnumeratorResultType.Component
                    Return Type.ToString & " " & ParentRow.ReferencedConfiguration.FileName
                Case Else
                    Return Type.ToString & " " & ParentRow.ReferencedConfiguration.FileName
            End Select
        End Function
    End Class

    Public Sub New(cw As ObveVik, root As BomRow, topLevelOnly As Boolean)
        _cw = cw
        ' Components is an iterator, so its body does not run here. It reads _root only when
        ' enumeration starts, which is after the assignment below.
        _enumerator = Components()
        _topLevelOnly = topLevelOnly
        _root = root
    End Sub

    Public ReadOnly Property Root As BomRow
        Get
            Return _root
        End Get
    End Property

    ''' <summary>
    ''' Visible rows that have children are expanded recursively; hidden or leaf rows become a
    ''' single Component result. Example: a root with visible A (child a1) and leaf B gives
    ''' StartSub(root), StartSub(A), Component(A,a1), EndSub(A), Component(root,B), EndSub(root).
    ''' </summary>
    Private Iterator Function GetChildren(parent As BomRow) As IEnumerable(Of DocumentEnumeratorResult)
        Yield New DocumentEnumeratorResult() With {
            .ParentRow = parent,
            .Type = DocumentEnumeratorResultType.StartSubAssembly
        }

        For Each child In parent.Children

            If child.Visible AndAlso child.HasChildren Then
                For Each component In GetChildren(child)
                    Yield component
                Next
            Else
                Yield New DocumentEnumeratorResult() With {
                    .ParentRow = parent,
                    .ChildRow = child,
                    .Type = DocumentEnumeratorResultType.Component
                }
            End If

        Next

        Yield New DocumentEnumeratorResult() With {
            .ParentRow = parent,
            .Type = DocumentEnumeratorResultType.EndSubAssembly
        }
    End Function

    Friend Iterator Function Components() As IEnumerable(Of DocumentEnumeratorResult)
        Yield New DocumentEnumeratorResult() With {
            .ParentRow = _cw.CreateRootRow,
            .Type = DocumentEnumeratorResultType.StartMainAssembly
        }

        ' With no root, the sequence stops right after the start marker and yields no end marker.
        If _root Is Nothing Then Return
        If _root.Children IsNot Nothing Then
            For Each child In GetChildren(_root)
                Yield child
            Next
        End If

        Yield New DocumentEnumeratorResult() With {
            .ParentRow = _cw.CreateRootRow,
            .Type = DocumentEnumeratorResultType.EndMainAssembly
        }
    End Function

End Class
End Namespace

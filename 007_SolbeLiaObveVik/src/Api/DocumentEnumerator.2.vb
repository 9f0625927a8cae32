' Walks a bill-of-materials tree lazily, turning it into a flat stream of start, component and end
' events. GetChildren recurses depth-first: for each row it yields StartSubAssembly (preceded by
' StartMainAssembly when the row is _root), then each child's own nested events (unless
' _topLevelOnly), followed by that child's Component event, and finally EndSubAssembly (and
' EndMainAssembly for _root). The first complete pass over a row reads its configuration and
' components, rebuilds Children and sets HasBeenRead. Later passes replay the cached Children
' without reading again. GetChildren2 starts the walk from _root.
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Xml

Namespace SolbeLia.ObveVik.Api
Partial Public Class DocumentEnumerator

#Region "Lazy Iterators"

    ''' <summary>
    ''' A child's subtree comes before its Component event, so nested assemblies close before the
    ''' row holding them is reported. Example: root with child A, whose read succeeds and which has
    ''' no components: StartMain, StartSub(root), StartSub(A), EndSub(A), Component(root,A),
    ''' EndSub(root), EndMain.
    ''' </summary>
    Private Iterator Function GetChildren(ByVal parent As BomRow) As IEnumerable(Of DocumentEnumeratorResult)
        ' Cached branch makes no Read calls and emits the same event shape as the first pass,
        ' built from the Children list stored then.
        If (parent.HasBeenRead) Then
            If (parent Is _root) Then
                Yield New DocumentEnumeratorResult With {
                                            .Type = DocumentEnumeratorResultType.StartMainAssembly,
                                            .ParentRow = parent
                                        }
            End If

            Yield New DocumentEnumeratorResult With {
                                        .Type = DocumentEnumeratorResultType.StartSubAssembly,
                                        .ParentRow = parent
                                    }

            For Each child In parent.Children
                If (Not _topLevelOnly) Then
                    For Each child_result In GetChildren(child)
                        Yield child_result
                    Next
                End If

                Yield New DocumentEnumeratorResult With {
                                            .Type = DocumentEnumeratorResultType.Component,
                                            .ParentRow = parent,
                                            .ChildRow = child
                                        }
            Next

            Yield New DocumentEnumeratorResult With {
                                        .Type = DocumentEnumeratorResultType.EndSubAssembly,
                                        .ParentRow = parent
                                    }

            If (parent Is _root) Then
                Yield New DocumentEnumeratorResult With {
                                            .Type = DocumentEnumeratorResultType.EndMainAssembly,
                                            .ParentRow = _root
                                        }
            End If
        Else
            ' If this Read fails, nothing is yielded for the row and HasBeenRead stays False, so a
            ' later enumeration tries again; the caller still yields its Component event for the
            ' row.
            Dim success As Boolean = parent.ReferencedConfiguration.Read()

            If (success) Then
                If (parent Is _root) Then
                    Yield New DocumentEnumeratorResult With {
                                                .Type = DocumentEnumeratorResultType.StartMainAssembly,
                                                .ParentRow = parent
                                            }
                End If

                Yield New DocumentEnumeratorResult With {
                                            .Type = DocumentEnumeratorResultType.StartSubAssembly,
                                            .ParentRow = parent
                                        }

                ' Components are read at most once per configuration; if ReadComponents fails,
                ' Start and End are still yielded with nothing between them.
                If (parent.ReferencedConfiguration.ReferencedComponents Is Nothing) Then
                    success = parent.ReferencedConfiguration.ReadComponents()
                Else
                    success = True
                End If

                If (success) Then
                    ' Rebuilt from scratch because a pass abandoned midway can leave rows here
                    ' without setting HasBeenRead; the cached branch later trusts this list.
                    parent.Children.Clear()
                    For Each reference In parent.ReferencedConfiguration.ReferencedComponents
                        ' References that fail to read are skipped and never become rows.
                        If (Not reference.Read()) Then Continue For

                        Dim child As New BomRow(parent, reference)
                        parent.Children.Add(child)

                        Dim result As New DocumentEnumeratorResult With {
                                                    .Type = DocumentEnumeratorResultType.Component,
                                                    .ParentRow = parent,
                                                    .ChildRow = child
                                                }

                        If (Not _topLevelOnly) Then
                            For Each child_result In GetChildren(child)
                                Yield child_result
                            Next
                        End If

                        ' Built before the recursion but yielded after it, keeping the
                        ' subtree-first order.
                        Yield result
                    Next
                End If

                Yield New DocumentEnumeratorResult With {
                                            .Type = DocumentEnumeratorResultType.EndSubAssembly,
                                            .ParentRow = parent
                                        }

                If (parent Is _root) Then
                    Yield New DocumentEnumeratorResult With {
                                                .Type = DocumentEnumeratorResultType.EndMainAssembly,
                                                .ParentRow = _root
                                            }
                End If

                ' Set only once the whole subtree has been yielded, so an enumeration stopped
                ' early leaves the row to be re-read next time.
                parent.HasBeenRead = True
            End If
        End If
    End Function

    Private Iterator Function GetChildren2() As IEnumerable(Of DocumentEnumeratorResult)
        Dim results = GetChildren(_root)

        For Each child In results
            Yield child
        Next
    End Function

#End Region

End Class
End Namespace

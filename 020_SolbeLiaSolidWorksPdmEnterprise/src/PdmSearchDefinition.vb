' Nodes of the parsed search tree. Each keeps its source row and leading-blank depth; operators
' hold child operators and conditions and default to AND.
Imports System
Imports System.Collections.Generic

Imports SolbeLia.Interfaces
Imports SolbeLia.Interfaces.Cad

Public MustInherit Class PdmSearchDefiniton
    Property Depth As Integer

    Property Line As String()
End Class

Public Class PdmSearchBooleanOperator
    Inherits PdmSearchDefiniton
    Property Type As PdmSearchBooleanOperatorType = PdmSearchBooleanOperatorType.And

    Property ChildOperators As New List(Of PdmSearchBooleanOperator)

    Property Variables As New List(Of PdmSearchBooleanOperatorVariable)
End Class

' Looks up elements anywhere below a wrapped XML element by their Id attribute. Ids lists every
' descendant's Id in document order, and the indexer returns the first descendant whose Id
' matches, or Nothing. Both re-query the element on each access, so later edits to the tree are
' seen at once.
Namespace SolbeLia.ObveVik
    Public Class NumberGeneratorElementDictionary

        Private _numberGeneratorsElement As XElement
        Public Sub New(numberGeneratorsElement As XElement)
            _numberGeneratorsElement = numberGeneratorsElement
        End Sub

        Public ReadOnly Property NumberGeneratorsElement() As XElement
            Get
                Return _numberGeneratorsElement
            End Get
        End Property

        Public ReadOnly Property Ids() As String()
            Get
                ' A descendant without an Id attribute yields Nothing and repeated Ids are kept,
                ' so three descendants, one lacking Id, give three entries, one of them Nothing.
                Dim codeElements As IEnumerable(Of String) = From descendant As XElement In NumberGeneratorsElement.Descendants()
                                                              Select descendant.@Id

                Return codeElements.ToArray

            End Get
        End Property

        Default Public ReadOnly Property Item(Id As String) As XElement
            Get
                Dim element As XElement = Nothing

                ' Matching is case-sensitive, and a descendant without an Id attribute never
                ' matches a given Id.
                Dim codeElements As IEnumerable(Of XElement) = From descendant As XElement In NumberGeneratorsElement.Descendants()
                                                               Where String.Equals(descendant.@Id, Id)

                ' When several descendants share the Id, the first in document order is returned.
                If codeElements.Count > 0 Then
                    element = codeElements(0)
                Else
                    element = Nothing
                End If
                Return element
            End Get
        End Property


    End Class
End Namespace

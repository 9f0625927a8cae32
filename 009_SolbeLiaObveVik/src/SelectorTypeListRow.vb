' Holds one row of selector list data as column-id and value pairs, and writes that row out as
' XML. The default indexer reads and writes values by column id. ToXml keeps only the values whose
' column still exists.
Imports System.Xml.Linq
Imports System.Collections.Generic

Namespace SolbeLia.ObveVik
    Public Class SelectorTypeListRow

        Private _Values As New List(Of SelectorTypeListRowValue)()

        ''' <summary>
        ''' Lookup uses the first entry with a matching ColumnRef. If a column id appears twice,
        ''' later entries are neither read nor updated.
        ''' </summary>
        Default Public Property Value(columnRef As String) As String
            Get
                Dim info As SelectorTypeListRowValue = (From v In Values
                                                        Where v.ColumnRef = columnRef).FirstOrDefault()

                If info Is Nothing Then
                    ' A missing column reads as an empty string, not Nothing, so callers cannot
                    ' tell it apart from a stored empty value.
                    Return String.Empty
                End If

                Return info.Value
            End Get
            Set(value As String)

                Dim info As SelectorTypeListRowValue = (From v In Values
                                                        Where v.ColumnRef = columnRef).FirstOrDefault()

                If info Is Nothing Then
                    ' Writing to an unknown column appends a new entry rather than failing.
                    info = New SelectorTypeListRowValue With {.ColumnRef = columnRef, .Value = value}
                    Me.Values.Add(info)
                Else
                    info.Value = value
                End If
            End Set
        End Property

        Public Property Values As List(Of SelectorTypeListRowValue)
            Get
                Return _Values
            End Get
            Set(value As List(Of SelectorTypeListRowValue))
                ' Replacing the list swaps the backing store that both the indexer and ToXml use.
                _Values = value
            End Set
        End Property

        Public Function ToXml(columns As IEnumerable(Of DataColumnSection)) As XElement
            Dim rowElement As XElement = <cw:SelectorTypeListRow xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"/>

            For Each v In Values
                Dim datacolumn As DataColumnSection = (From c In columns
                                                       Where c.Id = v.ColumnRef).FirstOrDefault()

                ' Values whose ColumnRef matches no column Id are dropped; for example, values for
                ' A and B with only column A produce one child element.
                If datacolumn Is Nothing Then Continue For

                rowElement.Add(<cw:SelectorTypeListRowColumnValue ColumnRef=<%= v.ColumnRef %>
                                   Value=<%= v.Value %>
                                   xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"/>)
            Next

            Return rowElement
        End Function

    End Class
End Namespace

' Holds selection descriptions in an observable list and serializes them as an int:Selections
' element of int:Selection children, each built by SelectionInfoBase.
Imports System.Collections.ObjectModel
Imports System.Xml.Linq
Imports <xmlns:int="http://www.solbelia.com/Schemas/Cad/Interfaces.1.1.0.xsd">

Public Class SelectionInfoCollection
    Inherits ObservableCollection(Of ISelectionInfo)

    Public Shared Function FromXml(ByVal source As XElement) As SelectionInfoCollection

        Dim result As SelectionInfoCollection = New SelectionInfoCollection
        ' FromXml expects the element that contains int:Selections, while ToXml returns the
        ' int:Selections element itself, so pass ToXml's parent, not its result.
        Dim items = From e In source.<int:Selections>(0).<int:Selection> Select SelectionInfoBase.FromXml(e)
        For Each item As ISelectionInfo In items
            result.Add(item)
        Next
        Return result

    End Function

    Public Function ToXml() As XElement
        Dim e As XElement = <int:Selections></int:Selections>
        For Each info As ISelectionInfo In Me
            e.Add(info.ToXml())
        Next
        Return e
    End Function


End Class

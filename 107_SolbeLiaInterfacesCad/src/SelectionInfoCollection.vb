' Observable list of selections that reads and writes a Selections XML element.
Imports System.Collections.ObjectModel
Imports System.Xml.Linq
Imports <xmlns:int="http://www.solbelia.com/Schemas/Cad/Interfaces.1.1.0.xsd">
Public Class SelectionInfoCollection : Inherits ObservableCollection(Of ISelectionInfo)

	Public Sub New()
		MyBase.New()
	End Sub

	Public Shared Function FromXml(ByVal source As System.Xml.Linq.XElement) _
	   As SelectionInfoCollection
		Dim result As New SelectionInfoCollection()

		' FromXml expects the parent of a Selections element, while ToXml returns the Selections
		' element itself, so ToXml output must be wrapped before it is read back. Only the first
		' Selections child is read, and every item becomes a SelectionInfo.
		Dim selections = source.<int:Selections>(0).<int:Selection>.Select(
			Function(e) SelectionInfo.FromXml(e))
		For Each selection As ISelectionInfo In selections
			result.Add(selection)
		Next

		Return result
	End Function

	Public Function ToXml() As XElement
		Dim result As XElement = <int:Selections/>

		For Each selection As ISelectionInfo In Me
			result.Add(selection.ToXml())
		Next

		Return result
	End Function

End Class

' Converts between EPDM hook condition XML and objects. EpdmFolder reads each Folder child into a
' list of folder ids with subfolder flags, and writes the list back out. EpdmCommandType keeps its
' source element, fills its condition list from the children of its Conditions element through
' EpdmCondition.Parse, and writes a new element from CommandId and that list. EpdmHookType only
' keeps an element for its derived types.
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
	''' <summary>
	''' Represents the folders used as a condition for an EPDM hook
	''' </summary>
	Public Class EpdmFolder
		Inherits EpdmCondition

		Sub New(e As XElement)
			MyBase.New(e)
			_folders = New List(Of EpdmFolderData)
			If e IsNot Nothing Then
				' CInt throws if the FolderId text is not a number.
				For Each ef In e.<cw:Folder>
					Dim itm = New EpdmFolderData With {
						.Id = CInt(ef.@FolderId)}
					Dim includeSubFolders As Boolean = False
					' TryParse leaves the flag False when the attribute is missing or is not
					' "true" or "false" in any letter case.
					Boolean.TryParse(ef.@IncludeSubFolders, includeSubFolders)
					itm.IncludeSubFolders = includeSubFolders
					_folders.Add(itm)
				Next
			End If
		End Sub

		Public Shared Function Parse(e As XElement) As EpdmFolder
			Return New EpdmFolder(e)
		End Function

		Private _folders As New List(Of EpdmFolderData)
		Public Property Folders As IEnumerable(Of EpdmFolderData)
			Get
				Return _folders
			End Get
			Set(value As IEnumerable(Of EpdmFolderData))
				' The incoming items are copied before the clear, because value may be _folders
				' itself or a query over it, and clearing first would empty it.
				Dim items As New List(Of EpdmFolderData)(value)
				_folders.Clear()
				_folders.AddRange(items)
			End Set
		End Property

		Public Overrides Function ToXml() As XElement
			Dim result As XElement = <cw:EpdmFolder/>
			With result
				For Each f In _folders
					' The invariant culture writes "True" or "False", which Boolean.TryParse in
					' the constructor reads back.
					.Add(<cw:Folder FolderId=<%= f.Id %> IncludeSubFolders=<%= f.IncludeSubFolders.ToString(System.Globalization.CultureInfo.InvariantCulture) %>/>)
				Next
			End With
			Return result
		End Function
	End Class

	Public Class EpdmCommandType
		Private ReadOnly _element As XElement

		Sub New(e As XElement)
			_element = e
			ParseConditions()
		End Sub

		Sub New()
			' A new element has an empty Conditions child, so ParseConditions adds nothing.
			_element = CreateElement()
			ParseConditions()
		End Sub

		Private Sub ParseConditions()
			' Each child of Conditions is parsed on its own, and children that parse to Nothing
			' are skipped.
			For Each ec In _element.<cw:Conditions>.Elements
				Dim c = EpdmCondition.Parse(ec)
				If (c IsNot Nothing) Then
					_conditions.Add(c)
				End If
			Next
		End Sub

		Private Function CreateElement() As XElement
			Dim result As XElement
			result = <cw:EpdmCommandType>
						 <cw:Conditions></cw:Conditions>
					 </cw:EpdmCommandType>
			Return result
		End Function

		Public Property CommandId As Integer
		Public Function ToXml() As XElement
			Dim conditionsElement = <cw:Conditions/>
			With conditionsElement
				For Each cd In Me.Conditions
					.Add(cd.ToXml)
				Next
			End With
			' The output is built from CommandId and Conditions alone, so later changes to the
			' list are written and _element is not used.
			Dim result As XElement = <cw:EpdmCommandType CommandId=<%= CommandId %>/>
			result.Add(conditionsElement)
			Return result
		End Function

		Public Shared Function Parse(e As XElement) As EpdmCommandType
			Dim id As Integer
			' Parse returns Nothing when CommandId is missing or not an integer; for "12" the
			' command gets id 12.
			If Integer.TryParse(e.@CommandId, id) Then
				Return New EpdmCommandType(e) With {.CommandId = id}
			End If
			Return Nothing
		End Function

		Private ReadOnly _conditions As New List(Of EpdmCondition)
		Public ReadOnly Property Conditions As List(Of EpdmCondition)
			Get
				Return _conditions
			End Get
		End Property
	End Class

	Public MustInherit Class EpdmHookType
		Private ReadOnly _element As XElement

		Friend MustOverride Function ToXml() As XElement

		Protected Sub New(e As XElement)
			_element = e
		End Sub

		Public Sub New()
			' Without a source element, the element comes from the derived type's ToXml.
			_element = ToXml()
		End Sub

	End Class

	Public MustInherit Class EpdmHookCondition
	End Class

	Public Class TransitionCondition

	End Class

End Namespace

' Profile sections here keep all their settings as attributes of one XElement each, so the XML
' tree is their shared state. XmlElementSection owns that element: it takes a given element or
' builds one through CreateElement, and keeps the tree in step when sections are added, removed or
' cloned. Attributes whose names end in "Ref" link one element to another element's Id; they are
' collected for dependency lookup, copied into clipboard data, and remapped when a section is
' inserted. The two number generator sections read their settings from the element and hand it to
' the generator they create.
Imports System.Reflection
Imports SolbeLia.NumberGenerator
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
	Public Class EpdmNumberGeneratorSection
		Inherits NumberGeneratorSectionBase

		Public Sub New(parent As NumberGeneratorsSection, serializedSection As SerializedProfileSection)
			MyBase.New(parent, serializedSection)

		End Sub

		Public Sub New(parent As ProfileSection)
			MyBase.New(parent)

		End Sub

		Public Sub New(parent As ProfileSection, e As XElement)
			MyBase.New(parent, e)
		End Sub

		Protected Overrides Function CreateElement() As XElement
			' A new element starts with the same "TempId" value that Clone writes into copied Ids;
			' the Id property reads this attribute.
			Return <cw:EpdmNumberGenerator Id="TempId"/>
		End Function

		Public Property VaultRef() As String
			Get
				Return Element.@VaultRef
			End Get
			Set(value As String)
				Element.@VaultRef = value
			End Set
		End Property

		Public Property SerialNumberName() As String
			Get
				Return Element.@SerialNumberName
			End Get
			Set(value As String)
				Element.@SerialNumberName = value
			End Set
		End Property

		Shadows ReadOnly Property Connection As EpdmVaultSection
			Get
				' Looks the vault up among Root.Connections by VaultRef; CreateGenerator reads
				' Connection.Element, so VaultRef must name an existing EpdmVaultSection before a
				' generator is created.
				Return Root.Connections.FindChild(Of EpdmVaultSection)(VaultRef)
			End Get
		End Property

		Public Overrides Function CreateGenerator() As NumberGenerator.NumberGeneratorBase
			Dim epdm As New EpdmNumberGenerator(Element, Connection.Element)
			Return epdm
		End Function

		Public Overrides ReadOnly Property DragDropBehavior As DragDropBehavior
			Get
				Return DragDropBehavior.CanBeCopied
			End Get
		End Property

	End Class

	Public Class XmlNumberGeneratorSection
		Inherits NumberGeneratorSectionBase

		Public Sub New(parent As NumberGeneratorsSection, serializedSection As SerializedProfileSection)
			MyBase.New(parent, serializedSection)
		End Sub

		Public Sub New(parent As ProfileSection)
			MyBase.New(parent)
		End Sub

		Public Sub New(parent As ProfileSection, e As XElement)
			MyBase.New(parent, e)
		End Sub

		Public Property FileName() As String
			Get
				Return Element.@FileName
			End Get
			Set(value As String)
				Element.@FileName = value
			End Set
		End Property

		Public Property CounterRef() As String
			Get
				Return Element.@CounterRef
			End Get
			Set(value As String)
				Element.@CounterRef = value
			End Set
		End Property

		''' <summary>
		''' Relative names are resolved against the profile directory: FileName "counters.xml" with
		''' directory "C:\P" gives "C:\P\counters.xml". An empty FileName or a missing file yields
		''' an empty SimpleCounterDocument instead of an error.
		''' </summary>
		Public Function CreateCounterDocument() As CounterDocument
			If String.IsNullOrEmpty(FileName) Then
				Return New SimpleCounterDocument
			End If
			Dim fileFullName As String = FileName
			If Not System.IO.Path.IsPathRooted(FileName) Then
				Dim profiledir As String = Root.Profile.DirectoryName
				' The separator is added only when the directory is non-empty and lacks one; with
				' an empty directory the relative name is left unchanged.
				If Not String.IsNullOrEmpty(profiledir) AndAlso Not profiledir.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
					profiledir &= System.IO.Path.DirectorySeparatorChar
				End If
				fileFullName = profiledir & fileFullName
			End If
			If System.IO.File.Exists(fileFullName) Then
				Return CounterDocument.Load(fileFullName, CounterRef)
			End If
			Return New SimpleCounterDocument
		End Function

		Public Overrides Function CreateGenerator() As NumberGenerator.NumberGeneratorBase
			' The profile directory is passed so the generator can resolve a relative FileName
			' itself.
			Return New XmlNumberGenerator(Element, Root.Profile.DirectoryName)
		End Function

		Public Overrides ReadOnly Property DragDropBehavior As DragDropBehavior
			Get
				Return DragDropBehavior.CanBeCopied
			End Get
		End Property

	End Class

	Public Class ProfileSectionCollection
		Inherits ObjectModel.ReadOnlyCollection(Of ProfileSection)

		''' <summary>
		''' Friend, so only this assembly can build the collection, and callers get it read-only.
		''' </summary>
		Friend Sub New(items As List(Of ProfileSection))
			MyBase.New(items)
		End Sub

	End Class

	Public MustInherit Class XmlElementSection
		Inherits ProfileSection

		Private _element As XElement

		Protected MustOverride Function CreateElement() As XElement

		Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
			' Only this constructor builds child sections; callers of the other constructors must
			' call CreateChildren themselves, as Clone does.
			Me.New(parent, serializedSection.SectionElement)
			CreateChildren()
		End Sub

		Friend Sub New(parent As ProfileSection, e As XElement)
			MyBase.New(parent)
			_element = e
		End Sub

		Friend Sub New(parent As ProfileSection)
			MyBase.New(parent)
			' CreateElement is an override called during base construction, so implementations
			' must not rely on fields of the derived class being set.
			_element = CreateElement()
		End Sub

		Protected Friend ReadOnly Property Element() As XElement
			Get
				Return _element
			End Get
		End Property

		Public Overrides ReadOnly Property Id As String
			Get
				Return Element.@Id
			End Get
		End Property


		''' <summary>
		''' The lambda is declared before it is assigned so it can call itself and walk every
		''' descendant. Each distinct value of an unqualified attribute ending in "Ref" is returned
		''' once.
		''' </summary>
		Public Function ResolveAffectingSectionIds() As IEnumerable(Of String)
			Dim fileIds As New List(Of String)
			Dim addIds As Action(Of XElement)
			addIds = New Action(Of XElement)(
				Sub(e)
					'check for Ref-attributes
					For Each at As XAttribute In e.Attributes
						If at.Name.Namespace Is XNamespace.None AndAlso at.Name.LocalName.EndsWith("Ref") AndAlso Not fileIds.Contains(at.Value) Then
							fileIds.Add(at.Value)
						End If
					Next

					'now test child elements
					For Each el As XElement In e.Elements
						addIds.Invoke(el)
					Next

				End Sub)

			'now start adding ids
			addIds.Invoke(Element)

			Return fileIds
		End Function

		''' <summary>
		''' Builds clipboard XML: a copy of the element, its runtime type name, and every element it
		''' references directly or through other references.
		''' </summary>
		Public Overridable Function SerializeToString() As String
			Dim data As String
			Dim newNode As XElement
			Dim definitions As New List(Of XElement)

			Dim addDefinitions As Action(Of XElement)

			addDefinitions = New Action(Of XElement)(Sub(parentElement)

														 'collect all Ref attributes of the element and its descendants
														 Dim ancestors As New List(Of XAttribute)
														 For Each e As XElement In parentElement.DescendantsAndSelf
															 For Each at As XAttribute In e.Attributes
																 If at.Name.LocalName.EndsWith("Ref") And Not String.IsNullOrEmpty(at.Value) Then
																	 ancestors.Add(at)
																 End If
															 Next

														 Next
														 ' Targets are matched by Id across the whole
														 ' document, so the element must belong to an
														 ' XDocument. Skipping elements already collected
														 ' stops reference cycles. Elements inside the
														 ' section itself are also skipped, since the copy
														 ' already carries them.
														 For Each ancestor As XAttribute In ancestors
															 'get the elements referred to by this attribute
															 For Each el As XElement In (From c As XElement In parentElement.Document.Descendants Where c.@Id = ancestor.Value)
																 'test if this id is already in the list
																 If Not definitions.Contains(el) Then
																	 'test if the element to be added doesn't descend from the element itself
																	 If Not parentElement.DescendantsAndSelf.Contains(el) Then
																		 definitions.Add(el)
																		 addDefinitions.Invoke(el)
																	 End If
																 End If
															 Next


														 Next
													 End Sub)

			addDefinitions.Invoke(Element)

			newNode = <cw:ClipboardData SectionTypeName=<%= Me.GetType().FullName %>>
						  <cw:Section><%= New XElement(Element) %></cw:Section>
						  <cw:ExternalReferences><%= definitions %></cw:ExternalReferences>
					  </cw:ClipboardData>

			data = newNode.ToString

			Return data
		End Function

		''' <summary>
		''' The parent check is needed because XNode.Remove throws on an element that has no parent.
		''' </summary>
		Public Overrides Sub Remove()
			MyBase.Remove()
			If Element.Parent IsNot Nothing Then
				Element.Remove()
			End If
		End Sub


		''' <summary>
		''' The XML is moved only for XmlElementSection children whose element is still detached.
		''' The index counts all child elements of the container: index 2 with three elements places
		''' the new one after the element at position 1, making it position 2. An index that is
		''' negative or not below the count appends.
		''' </summary>
		Public Overrides Sub AddChild(section As ProfileSection, Optional index As Integer = -1)
			MyBase.AddChild(section, index)
			Dim xmlSo As XmlElementSection = TryCast(section, XmlElementSection)
			If xmlSo IsNot Nothing AndAlso xmlSo.Element.Parent Is Nothing Then
				Dim parentChildren As XElement = ChildrenContainerElement
				Dim locals As New List(Of XAttribute)
				Dim ids As New Dictionary(Of String, XAttribute)
				For Each child As XElement In xmlSo.Element.DescendantsAndSelf
					For Each att As XAttribute In child.Attributes
						If att.Name.LocalName.EndsWith("Ref") And Not String.IsNullOrEmpty(att.Value) Then
							locals.Add(att)
						End If
						If att.Name.LocalName.Equals("Id") And Not String.IsNullOrEmpty(att.Value) Then
							If Not ids.ContainsKey(att.Value) Then
								ids.Add(att.Value, att)
							End If
						End If
					Next
				Next
				If index >= 0 And parentChildren.Elements.Count > index Then
					If index = 0 Then
						parentChildren.AddFirst(xmlSo.Element)
					Else
						Dim el As XElement = parentChildren.Elements.ElementAt(index - 1)
						el.AddAfterSelf(xmlSo.Element)
					End If
				Else
					parentChildren.Add(xmlSo.Element)
				End If
				'now adjust all the references
				For Each at As XAttribute In locals
					' Each Ref that matches an Id collected from the inserted subtree is set to
					' that Id attribute's current value. A Ref whose Id was not changed keeps its
					' value.
					If ids.ContainsKey(at.Value) Then
						at.Value = ids(at.Value).Value
					End If
				Next
			End If
		End Sub

		''' <summary>
		''' Overridable so a subclass can keep its children in a nested element instead of its own.
		''' </summary>
		Protected Overridable ReadOnly Property ChildrenContainerElement() As XElement
			Get
				Return Element
			End Get
		End Property

		''' <summary>
		''' Copies the element and sets every non-empty Id in the four listed namespaces to
		''' "TempId", so the copy does not repeat the original's Ids. Ids on elements in other
		''' namespaces are kept.
		''' </summary>
		Public Overrides Function Clone(newParent As ProfileSection) As ProfileSection
			Dim workElement As New XElement(Element)
			'replace all ids with a temporary id
			Dim namespaces As New List(Of XNamespace)
			namespaces.Add("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")
			namespaces.Add("http://www.solbelia.com/Schemas/Generic.1.1.0.xsd")
			namespaces.Add("http://www.solbelia.com/Schemas/Cad/FileNames.1.2.0.xsd")
			namespaces.Add("http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd")
			For Each child As XElement In workElement.DescendantsAndSelf
				If namespaces.Contains(child.Name.Namespace) Then
					For Each att As XAttribute In child.Attributes
						If att.Name.LocalName.Equals("Id") And Not String.IsNullOrEmpty(att.Value) Then
							att.Value = "TempId"
						End If
					Next
				End If
			Next
			' GetConstructor with only a type array finds public instance constructors, so each
			' cloneable subclass needs a public (ProfileSection, XElement) constructor.
			Dim constructor As ConstructorInfo = Me.GetType.GetConstructor(New Type() {GetType(ProfileSection), GetType(XElement)})
			If constructor Is Nothing Then
				Throw New XElmentConstructorNotFoundException(Me.GetType)
			End If
			' The clone is built for newParent but is not added to it here; the caller must do
			' that, for example through AddChild.
			Dim ps As ProfileSection = constructor.Invoke(New Object() {newParent, workElement})
			ps.CreateChildren()
			Return ps


		End Function


	End Class
End Namespace

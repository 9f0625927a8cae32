' Top of a profile's section tree: it wraps the profile document element and exposes the header
' text, an optional legacy script and the built-in child sections such as variables, number
' generators, connections, lists and features. After loading, ParseLegacyData upgrades the
' file-name and directory-name sections before every other child. CreateChildren builds the child
' sections, then places the lists element after the header and the features element right after
' lists. CreateProfileExpressionService wires the variables and the section lookup into an
' expression service. GetBrokenSections reports sections left without a parent or placed under a
' parent of the wrong type.
Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports System.Xml.Linq
Imports SolbeLia.Library
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

	''' <summary>
	''' Represents the root section in a SolbeLia.net profile.
	''' </summary>
	Public Partial Class RootSection
		Inherits AttachedXmlElementSection

		''' <summary>
		''' The XElement overload below does not assign _profile; only this one does.
		''' </summary>
		Friend Sub New(profile As Profile)
			MyBase.New(profile.DocumentElement)
			_profile = profile
		End Sub

		Friend Sub New(ByVal e As XElement)
			MyBase.New(e)
			CreateElements()
		End Sub

		Public Overrides ReadOnly Property IsBuiltinSection() As [Boolean]
			Get
				Return True
			End Get
		End Property

		Public ReadOnly Property Profile() As Profile
			Get
				Return _profile
			End Get
		End Property

#Region "ProfileDescription" 'section

		Property ProfileDescription() As String
			Get
				' First() throws InvalidOperationException when the Header or ProfileDescription
				' element is missing, in the getter and the setter alike.
				Return Element.<cw:Header>.First().<cw:ProfileDescription>.First().Value
			End Get
			Set(ByVal value As String)
				Element.<cw:Header>.First().<cw:ProfileDescription>.First().Value = value
			End Set
		End Property

#End Region
#Region "Comments" 'section

		Property ProfileComments() As String
			Get
				' As with ProfileDescription, a missing Header or Comments element makes First()
				' throw.
				Return Element.<cw:Header>.First().<cw:Comments>.First().Value
			End Get
			Set(ByVal value As String)
				Element.<cw:Header>.First().<cw:Comments>.First().Value = value
			End Set
		End Property

#End Region

		Public Property LegacyScript() As String
			Get
				' The script lives in the ScriptHost namespace rather than the profile namespace,
				' so it is looked up by an explicit XName.
				Dim ns As XNamespace = XNamespace.Get("http://www.solbelia.com/Schemas/Scripting/ScriptHost.1.1.0.xsd")
				Dim scriptName As XName = ns.GetName("Script")
				Dim codeName As XName = ns.GetName("Code")
				Dim script As XElement = Element.Elements(scriptName).FirstOrDefault()
				If script Is Nothing Then
					Return Nothing
				End If
				Dim code As XElement = script.Elements(codeName).FirstOrDefault()
				If code Is Nothing Then
					Return Nothing
				End If

				' An empty Code element is reported as Nothing, the same as a missing Script or
				' Code element.
				If String.IsNullOrEmpty(code.Value) Then
					Return Nothing
				End If

				Return code.Value
			End Get
			Set(ByVal value As String)
				Dim ns As XNamespace = XNamespace.Get("http://www.solbelia.com/Schemas/Scripting/ScriptHost.1.1.0.xsd")
				Dim scriptName As XName = ns.GetName("Script")
				Dim codeName As XName = ns.GetName("Code")
				Dim script As XElement = Element.Elements(scriptName).FirstOrDefault()
				' With no Script or Code element the setter does nothing, so it can only edit or
				' remove an existing script, never create one.
				If script Is Nothing Then
					Return
				End If
				Dim code As XElement = script.Elements(codeName).FirstOrDefault()
				If code Is Nothing Then
					Return
				End If
				' Null or empty text removes the whole Script element, which the getter then
				' reports as Nothing.
				If String.IsNullOrEmpty(value) Then
					script.Remove()
				Else
					code.Value = value
				End If
			End Set
		End Property


		Public Overrides ReadOnly Property Id() As [String]
			Get
				Dim typeName As String = Me.[GetType]().Name
				' Cuts the type name at its last "Section", so RootSection gives "Root"; a type
				' name without "Section" makes LastIndexOf return -1 and Substring throw
				' ArgumentOutOfRangeException.
				Return typeName.Substring(0, typeName.LastIndexOf("Section"))
			End Get
		End Property

#Region "Properties"

		Public ReadOnly Property Variables() As VariablesSection
			Get
				Return Me._variables
			End Get
		End Property


		Public ReadOnly Property NumberGenerators() As NumberGeneratorsSection
			Get
				Return Me._numberGenerators
			End Get
		End Property

		Public ReadOnly Property SharedActivities() As SharedActivitiesSection
			Get
				Return Me._sharedActivities
			End Get
		End Property

		Public ReadOnly Property Classifications() As GlobalClassificationsSection
			Get
				Return Me._globalClassifications
			End Get
		End Property

		Public ReadOnly Property Connections() As ConnectionsSection
			Get
				Return Me._connections
			End Get
		End Property

		Public ReadOnly Property FileNames() As FileNamesSection
			Get
				Return Me._fileNames
			End Get
		End Property


		Public ReadOnly Property DirectoryNames() As DirectoryNamesSection
			Get
				Return Me._directoryNames
			End Get
		End Property

		Public ReadOnly Property Modes() As ModesSection
			Get
				Return Me._modes
			End Get
		End Property

		Public ReadOnly Property Lists() As ListsSection
			Get
				Return Me._lists
			End Get
		End Property

		Public ReadOnly Property Features() As FeaturesSection
			Get
				Return Me._features
			End Get
		End Property

#End Region

		''' <summary>
		''' We need to upgrade all legacy data in a profile after loading.
		''' This must be done in a specific order, as later upgrades may depend upon earlier upgrades being run first.
		''' </summary>
		Friend Sub ParseLegacyData()
			' The children are snapshotted before any upgrade runs, so sections added or removed
			' during upgrades do not change the loop below.
			Dim children As ProfileSection() = Me.Children.ToArray()
			'the file name sections and directory name sections need to upgrade first
			Dim fileNames As FileNamesSection = Me.FindChildren(Of FileNamesSection)().FirstOrDefault()
			If fileNames IsNot Nothing Then
				fileNames.ForceParseLegacyData()
			End If

			Dim dirNames As DirectoryNamesSection = Me.FindChildren(Of DirectoryNamesSection)().FirstOrDefault()
			If dirNames IsNot Nothing Then
				dirNames.ForceParseLegacyData()
			End If

			'all other sections
			For Each child As ProfileSection In children
				' Skips the two sections forced above so they are not upgraded twice.
				If Not TypeOf child Is FileNamesSection And Not TypeOf child Is DirectoryNamesSection Then
					child.ForceParseLegacyData()
				End If
			Next
		End Sub


		Public Overrides Sub CreateChildren()
			Dim header As XElement
			CreateElements()

			' Features is excluded here and has its children created on its own after every other
			' child.
			For Each child As ProfileSection In Children.Except(New ProfileSection() {_features}).ToArray()
				child.CreateChildren()
			Next

			_features.CreateChildren()

			' header is Nothing when no Header element exists, and AddAfterSelf below would then
			' throw if lists is detached.
			header = Element.<cw:Header>.FirstOrDefault()

			' Lists is placed after the header only when it is detached; a lists element already
			' attached stays where it is.
			If _lists.Element.Parent Is Nothing Then
				header.AddAfterSelf(_lists.Element)
			End If

			' Features is detached and re-added so that it ends up directly after lists, wherever
			' it was before.
			If _features.Element.Parent IsNot Nothing Then
				_features.Element.Remove()
			End If

			_lists.Element.AddAfterSelf(_features.Element)
		End Sub

		Private Function CreateExpressionConverters() As IEnumerable(Of IExpressionPartConverter)
			' list of converters is a mixture of classic and eval. the classic converters will be removed once the eval syntax is fully rolled out.
			Dim converters As New List(Of IExpressionPartConverter)

			' The lambdas read Variables when they are invoked, not when they are built, so they
			' see the current variables section; this one looks variables up with FindChild, the
			' next with FindVariableByName.
			converters.Add(New VariableReferenceConverter(Function(ByVal ref As [String])
															  Dim section As VariableSection = Nothing
															  section = Variables.FindChild(Of VariableSection)(ref)

															  Return section
														  End Function))
			converters.Add(New VariableNameReferenceConverter(Function(ByVal ref As [String])
																  Dim section As VariableSection = Nothing
																  section = Variables.FindVariableByName(ref)

																  Return section
															  End Function))

			' new expressions preprocessing (Eval)
			converters.Add(New ProfileSectionConverter(
				 Function(ByVal ref As [String])
					 Dim section As ProfileSection = Nothing
					 section = FindChild(Of ProfileSection)(ref)

					 Return section
				 End Function))

			converters.Add(New SeparatorConverter())

			Return converters
		End Function

		Public Function CreateProfileExpressionService() As IExpressionService

			' parts is a function, so each call re-reads AllVariables and returns one part per
			' variable followed by a "-" separator; with variables A and B it yields A, B, "-".
			Dim parts = Function()
							Dim list = New List(Of ExpressionPart)

							For Each variable In Variables.AllVariables
								Dim part As New VariableSectionPart(variable)
								list.Add(part)
							Next

							list.Add(New SeparatorPart("-"))

							Return list
						End Function

			Dim profileValues = Function(ByVal ref As String)
									Dim value As Object = Nothing
									' Passes False as the second argument and hands back whatever
									' FindChild returns for the reference.
									value = FindChild(ref, False)
									Return value
								End Function

			Dim converters = CreateExpressionConverters()

			Dim createService = New ExpressionService(parts, profileValues, converters)

			Return createService
		End Function

		Friend Function GetBrokenSections() As IEnumerable(Of SolbeLia.ObveVik.ProfileSection)
			' Two kinds of section count as broken: those created by a feature that have no
			' parent, and those whose HasWrongTypeOfParent is set. A section meeting both tests
			' appears twice, because Concat keeps duplicates.
			Dim independents = Me.AllSections.Where(Function(s As ProfileSection) s.CreatedByFeature IsNot Nothing AndAlso s.Parent Is Nothing)
			Dim wrongParent = Me.AllSections.Where(Function(s As ProfileSection) s.HasWrongTypeOfParent).[Select](Function(s As ProfileSection) s)
			Return independents.Concat(wrongParent)
		End Function

	End Class

End Namespace

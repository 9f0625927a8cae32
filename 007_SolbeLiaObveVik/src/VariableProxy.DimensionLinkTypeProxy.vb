' Provides nested variable-type proxies: a linked chain of evaluated expression parts used to
' suppress empty values and repeated separators, a dimension-link proxy, and a material proxy,
' plus an exception that carries a variable id and a dictionary used for evaluating expressions.
' The dimension-link proxy reads its data from a raw target; when that is empty it falls back to
' legacy parameter-link XML, which is upgraded through chained XSLT stylesheets and narrowed to
' the element whose LegacyVariableRef matches. Its link type and group filter come from the value
' sources of other variables named in the definition. Those variables' proxies are attached lazily
' in NotifyValueChanged, and their Value changes are re-raised as LinkTypeChanged or
' GroupFilterChanged.
Imports System.ComponentModel
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Library
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Cad
Imports SolbeLia.Library.Application.SketchCaching
Imports System.Reactive.Concurrency
Imports System.Reactive.Linq
Imports SolbeLia.ObveVik.Activities.Extensibility
Imports SolbeLia.Cad.Document
Imports System.Xml.Serialization.XmlElementAttribute
Imports SolbeLia.Library.Profile
Imports SolbeLia.Library.Xml
Imports System.Xml.Xsl
Imports System.Xml.XPath
Imports SolbeLia.Library.Common.Extensions
Imports SolbeLia.Library.Settings
Imports System.Runtime.CompilerServices

Namespace SolbeLia.ObveVik

	Partial Public MustInherit Class VariableProxy


		Partial Public Class FormatVariableTypeProxy
			Inherits VariableTypeProxy

			''' <summary>
			''' Node in a doubly linked chain of evaluated expression parts. NextValue and
			''' PreviousValue must be wired by the code that builds the chain, because each walk
			''' below follows only those links.
			''' </summary>
			Private Class ExpressionValue

				Public Property Part As ExpressionPart

				Public Property EvaluatedValue As String

				Public Property IsEnabled As Boolean = True

				Public Property NextValue As ExpressionValue

				Public Property PreviousValue As ExpressionValue

				Public ReadOnly Property IsSeparator As Boolean
					Get
						Return TypeOf Part Is SeparatorPart
					End Get
				End Property

				''' <summary>
				''' Walks from this node to the end of the chain, enabling each non-separator only
				''' when its evaluated text has non-whitespace content; separators keep their
				''' current IsEnabled. For "A", sep, "", sep, "B" the third node becomes disabled
				''' and the others stay enabled.
				''' </summary>
				Public Sub DisableEmptyValuesToRight()
					Dim currentValue As ExpressionValue = Me
					While currentValue IsNot Nothing
						If Not currentValue.IsSeparator Then
							currentValue.IsEnabled = Not String.IsNullOrWhiteSpace(currentValue.EvaluatedValue)
						End If
						currentValue = currentValue.NextValue
					End While
				End Sub

				''' <summary>
				''' Acts only when this node is a separator. It disables every enabled separator
				''' that follows, up to the first enabled non-separator; disabled nodes are stepped
				''' over. After DisableEmptyValuesToRight on "A", sep, "" (disabled), sep, "B",
				''' calling this on the first separator disables the second, so only one separator
				''' remains between "A" and "B". Calling it before empties are disabled would stop
				''' at the "" node and leave both separators enabled.
				''' </summary>
				Public Sub DisableDuplicateSeparatorsToRight()
					If Not IsSeparator Then Return

					Dim currentValue As ExpressionValue = NextValue
					While currentValue IsNot Nothing
						If currentValue.IsEnabled Then
							If Not currentValue.IsSeparator Then Exit While
							currentValue.IsEnabled = False
						End If
						currentValue = currentValue.NextValue
					End While
				End Sub

				''' <summary>
				''' Ignores IsEnabled and tests the raw evaluated text, excluding this node itself.
				''' It returns True at the first later non-separator with non-whitespace text, and
				''' False for a node at the end of the chain.
				''' </summary>
				Public Function HasValuesToRight() As Boolean
					Dim currentValue As ExpressionValue = NextValue
					While currentValue IsNot Nothing
						If TypeOf currentValue.Part IsNot SeparatorPart Then
							If Not String.IsNullOrWhiteSpace(currentValue.EvaluatedValue) Then Return True
						End If
						currentValue = currentValue.NextValue
					End While
					Return False
				End Function

				''' <summary>
				''' Mirror of HasValuesToRight that walks PreviousValue links toward the start of
				''' the chain.
				''' </summary>
				Public Function HasValueToLeft() As Boolean
					Dim currentValue As ExpressionValue = PreviousValue
					While currentValue IsNot Nothing
						If TypeOf currentValue.Part IsNot SeparatorPart Then
							If Not String.IsNullOrWhiteSpace(currentValue.EvaluatedValue) Then Return True
						End If
						currentValue = currentValue.PreviousValue
					End While
					Return False
				End Function

			End Class
		End Class


		Public Class DimensionLinkVariableTypeProxy
			Inherits TypedVariableTypeProxy(Of DimensionLinkVariableTypeSection)

			''' <summary>
			''' The compiled-stylesheet cache is shared by every instance and keyed by stylesheet
			''' file name, so each stylesheet is loaded and compiled once per process.
			''' </summary>
			Shared Sub New()
				DimensionLinkVariableTypeProxy._stylesheets = New Dictionary(Of String, XslCompiledTransform)()
			End Sub

			Friend Sub New(ByVal variable As VariableProxy, ByVal definition As DimensionLinkVariableTypeSection)
				MyBase.New(variable, definition)
				Me._linkTypes = New List(Of DimensionLinkTypeSection)()
				Me._linkTypes = definition.LinkTypes
				' Legacy data lives in the variable's "ParameterLinks" property, and the legacy
				' target is created only when the definition asks for legacy support. When it is
				' Nothing, ParseLegacyData and RemoveLegacyData skip every legacy step.
				If definition.SupportLegacyData Then
					Me._legacyDataTargetType = New AttributeVariableTargetSection()
					Me._legacyDataTargetType.PropertyName = "ParameterLinks"
					Me._legacyDataTargetType.ValueSource = VariableValueSource.[Property]
					Me._legacyVariableRef = definition.LegacyVariableRef
				End If
				Me._rawDataTargetType = definition.LinkDataTargetType
				' Resolves the sources and targets of the variable that holds the link type. An
				' empty reference or an unknown variable yields empty arrays, so LinkType reads as
				' empty, its setter writes nothing, and IsLinkTypeCacheItem returns False.
				If Not String.IsNullOrEmpty(definition.LinkTypeVariableRef) Then
					Dim variableSection As VariableSection = DirectCast(variable.Definition.RootSection.Variables.FindChild(definition.LinkTypeVariableRef, False), VariableSection)
					If variableSection Is Nothing Then
						' An upper bound of -1 creates a zero-length array.
						Me._linkTypeVariableSources = New VariableTargetSection(-1) {}
						Me._linkTypeVariableTargets = New VariableTargetSection(-1) {}
					Else
						Me._linkTypeVariableSources = variableSection.ResolveValueSources()
						Me._linkTypeVariableTargets = variableSection.ResolveValueTargets()
					End If
				Else
					Me._linkTypeVariableSources = New VariableTargetSection(-1) {}
					Me._linkTypeVariableTargets = New VariableTargetSection(-1) {}
				End If
				' Same resolution for the group-filter variable. Each branch returns once the two
				' fields are set, so the final pair of assignments runs only when no reference is
				' configured.
				If Not String.IsNullOrEmpty(definition.GroupFilterVariableRef) Then
					Dim variableSection2 As VariableSection = DirectCast(variable.Definition.RootSection.Variables.FindChild(definition.GroupFilterVariableRef, False), VariableSection)
					If variableSection2 Is Nothing Then
						Me._groupFilterVariableSources = New VariableTargetSection(-1) {}
						Me._groupFilterVariableTargets = New VariableTargetSection(-1) {}
						Return
					End If
					Me._groupFilterVariableSources = variableSection2.ResolveValueSources()
					Me._groupFilterVariableTargets = variableSection2.ResolveValueTargets()
					Return
				End If
				Me._groupFilterVariableSources = New VariableTargetSection(-1) {}
				Me._groupFilterVariableTargets = New VariableTargetSection(-1) {}
			End Sub

			''' <summary>
			''' This type has no editor presenter; callers get Nothing.
			''' </summary>
			Public Overrides Function CreateEditorPresenter(ByVal documentManagerMode As DocumentManagerMode) As InputPresenterBase
				Return Nothing
			End Function

			''' <summary>
			''' Both WithEvents fields start as Nothing and are filled once by NotifyValueChanged.
			''' Their PropertyChanged handlers are declared further down.
			''' </summary>
			Private WithEvents _groupFilterVariableProxy As VariableProxy

			Private WithEvents _linkTypeVariableProxy As VariableProxy

			Private _legacyDataTargetType As AttributeVariableTargetSection

			Private _legacyVariableRef As String

			Private _rawDataTargetType As AttributeVariableTargetSection

			Private _groupFilterVariableSources As IEnumerable(Of VariableTargetSection)

			Private _groupFilterVariableTargets As IEnumerable(Of VariableTargetSection)

			Private _linkTypeVariableSources As IEnumerable(Of VariableTargetSection)

			Private _linkTypeVariableTargets As IEnumerable(Of VariableTargetSection)

			Private _linkTypes As IEnumerable(Of DimensionLinkTypeSection)

			Public ReadOnly Property LinkTypes As IEnumerable(Of DimensionLinkTypeSection)
				Get
					Return Me._linkTypes
				End Get
			End Property

			''' <summary>
			''' Read-only unless the variable has exactly one source; two or more sources give True.
			''' With one source it is editable when that source has no referenced document, when the
			''' document's mode has no active document, or when the referenced document is the
			''' active one. Any other document makes it read-only.
			''' </summary>
			Public ReadOnly Property IsReadOnly As Boolean
				Get
					If System.Linq.Enumerable.Count(Of IVariableSource)(MyBase.Variable.VariableSources) <> 1 Then
						Return True
					End If
					Dim variableSource As IVariableSource = System.Linq.Enumerable.First(Of IVariableSource)(MyBase.Variable.VariableSources)
					Dim referencedDocument As DocumentReference = variableSource.ReferencedDocument
					If referencedDocument Is Nothing OrElse referencedDocument.Mode.ActiveDocument Is Nothing Then
						Return False
					End If
					If referencedDocument IsNot Nothing AndAlso referencedDocument.Document Is referencedDocument.Mode.ActiveDocument.Document Then
						Return False
					End If
					Return True
				End Get
			End Property

			Public ReadOnly Property Preview As String
				Get
					Return MyBase.Variable.Value
				End Get
			End Property

			''' <summary>
			''' The getter returns the raw target value or, when that is empty, the matching legacy
			''' fragment. The setter writes the raw target and then removes the matching legacy
			''' entry, so later reads use the raw value only.
			''' </summary>
			Public Property RawData As String
				Get
					Return Me.ParseLegacyData(True)
				End Get
				Set(value As String)
					MyBase.Variable.Item(Me._rawDataTargetType) = value
					Me.RemoveLegacyData()
				End Set
			End Property

			''' <summary>
			''' Clears the raw target as well, so the link data is empty after the base clear.
			''' </summary>
			Public Overrides Sub ClearValue()
				MyBase.ClearValue()
				MyBase.Variable.Item(Me._rawDataTargetType) = Nothing
			End Sub

			''' <summary>
			''' On first use of a file name, loads the stylesheet from a resource via XmlProcessor,
			''' compiles it and caches it. It then transforms the input string through an XmlReader
			''' into a string. Parse or load failures propagate to the caller;
			''' ReadIntermediateLegacyData catches them.
			''' </summary>
			Private Function TransformLegacyData(ByVal value As String, ByVal styleSheetFileName As String) As String
				Dim xslCompiledTransform As New XslCompiledTransform()
				If DimensionLinkVariableTypeProxy._stylesheets.ContainsKey(styleSheetFileName) Then
					xslCompiledTransform = DimensionLinkVariableTypeProxy._stylesheets(styleSheetFileName)
				Else
					Dim xmlDocumentFromResource As IXPathNavigable = XmlProcessor.GetXmlDocumentFromResource(Me, styleSheetFileName)
					xslCompiledTransform = New XslCompiledTransform()
					xslCompiledTransform.Load(xmlDocumentFromResource)
					DimensionLinkVariableTypeProxy._stylesheets(styleSheetFileName) = xslCompiledTransform
				End If
				Using stringWriter As New StringWriter()
					Using textReader As New StringReader(value)
						Using reader As XmlReader = XmlReader.Create(textReader)
							Using writer As XmlWriter = XmlWriter.Create(stringWriter)
								xslCompiledTransform.Transform(reader, writer)
								Return stringWriter.ToString()
							End Using
						End Using
					End Using
				End Using
			End Function

			''' <summary>
			''' Clears the legacy flag and id, reads the upgraded legacy document, and deletes the
			''' DimensionLink element for this proxy's LegacyVariableRef. The whole upgraded
			''' document is written back, so the stored legacy data ends up in the latest format.
			''' Empty data or no match writes nothing, and any exception is traced and swallowed.
			''' </summary>
			Private Sub RemoveLegacyData()
				Try
					Me._hasLegacyData = False
					Me._legacyId = String.Empty
					If Me._legacyDataTargetType Is Nothing Then
					Else
						Dim text As String = Me.ReadIntermediateLegacyData()
						If String.IsNullOrEmpty(text) Then
						Else
							Dim xmlDocument As New XmlDocument()
							xmlDocument.LoadXml(text)
							' Selects a direct child of the document element named DimensionLink
							' in the "var" namespace, matched on its LegacyVariableRef attribute.
							Dim xpath As String = String.Format("var:DimensionLink[@LegacyVariableRef='{0}']", Me._legacyVariableRef)
							Dim xmlNode As XmlNode = xmlDocument.DocumentElement.SelectSingleNode(xpath, NamespaceManager)
							If xmlNode Is Nothing Then
							Else
								xmlNode.ParentNode.RemoveChild(xmlNode)
								text = xmlDocument.OuterXml
								MyBase.Variable.Item(Me._legacyDataTargetType) = text
							End If
						End If
					End If
				Catch ex As Exception
					Trace.TraceError("Error while removing legacy data:")
					Trace.TraceError(ex.ToString())
				End Try
			End Sub

			''' <summary>
			''' Reads the legacy target and returns empty or Nothing unchanged. It records the Id
			''' attribute of the first "pl:ParameterLinkType" element as LegacyId, or empty when
			''' there is none. It then upgrades the XML to the latest format by chaining stylesheets
			''' chosen by the root namespace. Any failure is traced and yields an empty string.
			''' </summary>
			Private Function ReadIntermediateLegacyData() As String
				Dim text As String = MyBase.Variable.Item(Me._legacyDataTargetType)
				If String.IsNullOrEmpty(text) Then
					Return text
				End If
				Try
					Dim xmlDocument As New XmlDocument()
					xmlDocument.LoadXml(text)
					' GetElementsByTagName matches the qualified name as written, including the
					' "pl" prefix. Indexing an empty node list gives Nothing rather than an error.
					Dim xmlNode As XmlNode = xmlDocument.GetElementsByTagName("pl:ParameterLinkType")(0)
					Me._legacyId = String.Empty
					If xmlNode IsNot Nothing Then
						Dim namedItem As XmlNode = xmlNode.Attributes.GetNamedItem("Id")
						If namedItem IsNot Nothing Then
							Me._legacyId = namedItem.Value
						End If
					End If
					' Each older format runs every step from its own version onward: the 2007.3.2
					' namespace goes through three stylesheets, 2009.0.0 through two, and 1.1.0
					' through one. Any other namespace is returned untransformed.
					Select Case xmlDocument.DocumentElement.NamespaceURI
						Case "http://www.solbelia.com/Schemas/Cad/ParameterLink.1.1.0.xsd"
							text = Me.TransformLegacyData(text, "ParameterLink.1.1.0.To.Latest.xslt")
						Case "http://www.solbelia.com/Schemas/Cad/ParameterLink.2009.0.0.xsd"
							text = Me.TransformLegacyData(text, "ParameterLink.1.0.0.To.1.1.0.xslt")
							text = Me.TransformLegacyData(text, "ParameterLink.1.1.0.To.Latest.xslt")
						Case "http://www.solbelia.com/Schemas/Cad/ParameterLink.2007.3.2.xsd"
							text = Me.TransformLegacyData(text, "ParameterLink.2007.3.2.To.1.0.0.xslt")
							text = Me.TransformLegacyData(text, "ParameterLink.1.0.0.To.1.1.0.xslt")
							text = Me.TransformLegacyData(text, "ParameterLink.1.1.0.To.Latest.xslt")
					End Select
					Return text
				Catch ex As Exception
					Trace.TraceError("Error occured while reading dimension link data:")
					Trace.TraceError(ex.ToString())
					Return String.Empty
				End Try
			End Function

			Public ReadOnly Property HasLegacyData As Boolean
				Get
					Return Me._hasLegacyData
				End Get
			End Property

			Private _legacyId As String

			Public ReadOnly Property LegacyId As String
				Get
					Return Me._legacyId
				End Get
			End Property

			''' <summary>
			''' Created on first use and shared. It binds the "var" prefix used in the DimensionLink
			''' XPath queries to the variable-definition namespace.
			''' </summary>
			Private Shared ReadOnly Property NamespaceManager As XmlNamespaceManager
				Get
					If DimensionLinkVariableTypeProxy._nsMgr Is Nothing Then
						DimensionLinkVariableTypeProxy._nsMgr = New XmlNamespaceManager(New NameTable())
						DimensionLinkVariableTypeProxy._nsMgr.AddNamespace("var", "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd")
					End If
					Return DimensionLinkVariableTypeProxy._nsMgr
				End Get
			End Property

			Private Shared _nsMgr As XmlNamespaceManager

			Private _hasLegacyData As Boolean

			''' <summary>
			''' A non-empty raw target value is returned as is. Legacy data is consulted only when
			''' the raw value is empty, a legacy target exists and doLegacy is True. HasLegacyData
			''' becomes True only when the legacy target holds text. The result is the outer XML of
			''' the first child of the matching DimensionLink element. A missing element, a missing
			''' child or any exception gives an empty string.
			''' </summary>
			Private Function ParseLegacyData(ByVal doLegacy As Boolean) As String
				Me._hasLegacyData = False
				Dim text As String = MyBase.Variable.Item(Me._rawDataTargetType)
				If String.IsNullOrEmpty(text) AndAlso Me._legacyDataTargetType IsNot Nothing And doLegacy Then
					If String.IsNullOrEmpty(MyBase.Variable.Item(Me._legacyDataTargetType)) Then
						Return text
					End If
					Me._hasLegacyData = True
					Try
						text = Me.ReadIntermediateLegacyData()
						Dim xmlDocument As New XmlDocument()
						xmlDocument.LoadXml(text.ToString())
						Dim xpath As String = String.Format("var:DimensionLink[@LegacyVariableRef='{0}']", Me._legacyVariableRef)
						Dim xmlNode As XmlNode = xmlDocument.DocumentElement.SelectSingleNode(xpath, DimensionLinkVariableTypeProxy.NamespaceManager)
						If xmlNode Is Nothing Then
							Return String.Empty
						End If
						Dim firstChild As XmlNode = xmlNode.FirstChild
						If firstChild Is Nothing Then
							Return String.Empty
						End If
						Return firstChild.OuterXml
					Catch
						' A failed upgrade, parse or lookup gives an empty string, the same as
						' when no element matches.
						Return String.Empty
					End Try
				End If
				Return text
			End Function

			''' <summary>
			''' The getter returns the first non-empty value across the link-type variable's
			''' sources, in their resolved order, or empty when none has a value. The setter writes
			''' the same value to every resolved target.
			''' </summary>
			Public Property LinkType As String
				Get
					For Each item As VariableTargetSection In Me._linkTypeVariableSources
						Dim text As String = MyBase.Variable.Item(item)
						If Not String.IsNullOrEmpty(text) Then
							Return text
						End If
					Next item
					Return String.Empty
				End Get
				Set(value As String)
					For Each item As VariableTargetSection In Me._linkTypeVariableTargets
						MyBase.Variable.Item(item) = value
					Next item
				End Set
			End Property

			''' <summary>
			''' Same first-non-empty lookup as LinkType, over the group-filter variable's sources.
			''' </summary>
			Public ReadOnly Property GroupFilter As String
				Get
					For Each item As VariableTargetSection In Me._groupFilterVariableSources
						Dim text As String = MyBase.Variable.Item(item)
						If Not String.IsNullOrEmpty(text) Then
							Return text
						End If
					Next item
					Return String.Empty
				End Get
			End Property

			''' <summary>
			''' After the base notification, attaches each watched proxy only once. A proxy is
			''' attached only when not yet set, its reference is configured, and the proxy source
			''' exists and contains that variable. Until all four hold, no change events can be
			''' raised.
			''' </summary>
			Public Overrides Sub NotifyValueChanged()
				MyBase.NotifyValueChanged()
				Dim proxySource As IVariableSource = MyBase.Variable.ProxySource
				Dim definition As DimensionLinkVariableTypeSection = CType(MyBase.Variable.Definition.Type, DimensionLinkVariableTypeSection)
				If Me._groupFilterVariableProxy Is Nothing AndAlso Not String.IsNullOrEmpty(definition.GroupFilterVariableRef) AndAlso proxySource IsNot Nothing AndAlso proxySource.HasVariable(definition.GroupFilterVariableRef) Then
					Me._groupFilterVariableProxy = MyBase.Variable.ProxySource(definition.GroupFilterVariableRef)
				End If
				' The inverted condition with an empty branch leaves the link-type proxy unchanged
				' in every case except the one that attaches it.
				If Me._linkTypeVariableProxy IsNot Nothing OrElse String.IsNullOrEmpty(definition.LinkTypeVariableRef) OrElse proxySource Is Nothing OrElse Not proxySource.HasVariable(definition.LinkTypeVariableRef) Then
				Else
					Me._linkTypeVariableProxy = MyBase.Variable.ProxySource(definition.LinkTypeVariableRef)
				End If
			End Sub

			''' <summary>
			''' True when the cache item's Id equals the ParameterPath of any group-filter source.
			''' With no configured filter variable the list is empty and the result is False.
			''' </summary>
			Public Function IsFilterCacheItem(ByVal cacheItem As CacheItem) As Boolean
				For Each item As VariableTargetSection In Me._groupFilterVariableSources
					If cacheItem.Id = item.ParameterPath Then
						Return True
					End If
				Next item
				Return False
			End Function

			Public Function IsLinkTypeCacheItem(ByVal cacheItem As CacheItem) As Boolean
				For Each item As VariableTargetSection In Me._linkTypeVariableSources
					If cacheItem.Id = item.ParameterPath Then
						Return True
					End If
				Next item
				Return False
			End Function

			''' <summary>
			''' Assigning Nothing to a WithEvents field removes its handlers, so the watched proxies
			''' no longer call back into a disposed instance.
			''' </summary>
			Protected Overrides Sub Dispose(ByVal disposing As Boolean)
				MyBase.Dispose(disposing)
				Me._groupFilterVariableProxy = Nothing
				Me._linkTypeVariableProxy = Nothing
			End Sub

			''' <summary>
			''' Reacts only to "Value" changes and raises GroupFilterChanged only when the filter
			''' differs from the last value seen. The last value starts as Nothing, and VB string
			''' comparison treats Nothing as equal to empty. An initial empty filter therefore
			''' raises nothing.
			''' </summary>
			Private Sub _groupFilterVariableProxy_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Handles _groupFilterVariableProxy.PropertyChanged
				If e.PropertyName = "Value" Then
					Dim groupFilter As String = Me.GroupFilter
					If Me._currentGroupFilter <> groupFilter Then
						Me._currentGroupFilter = groupFilter
						RaiseEvent GroupFilterChanged(Me, EventArgs.Empty)
					End If
				End If
			End Sub

			''' <summary>
			''' Same change detection for the link type, raising LinkTypeChanged.
			''' </summary>
			Private Sub _linkTypeVariableProxy_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Handles _linkTypeVariableProxy.PropertyChanged
				If e.PropertyName = "Value" Then
					Dim linkType As String = Me.LinkType
					If Me._currentLinkType <> linkType Then
						Me._currentLinkType = linkType
						RaiseEvent LinkTypeChanged(Me, EventArgs.Empty)
					End If
				End If
			End Sub

			Public Event GroupFilterChanged As EventHandler

			Public Event LinkTypeChanged As EventHandler

			Private _currentGroupFilter As String

			Private _currentLinkType As String

			Private Shared _stylesheets As Dictionary(Of String, XslCompiledTransform)

		End Class

		''' <summary>
		''' Material variable type with no editor; requesting one throws NotImplementedException.
		''' </summary>
		Public Class MaterialVariableTypeProxy
			Inherits TypedVariableTypeProxy(Of MaterialVariableTypeSection)

			Friend Sub New(variable As VariableProxy, definition As MaterialVariableTypeSection)
				MyBase.New(variable, definition)
			End Sub

			Public Overrides Function CreateEditorPresenter(documentManagerMode As DocumentManagerMode) As InputPresenterBase
				Throw New NotImplementedException
			End Function

		End Class

		Public Delegate Sub RelatedCacheItemChangedEventHandler(sender As Object, cacheItem As CacheItem)

	End Class


	''' <summary>
	''' Carries the id of the variable whose type could not be initialized, alongside the message
	''' and inner exception.
	''' </summary>
	Public Class InitializingVariableTypeFailedException
		Inherits Exception

		Public Sub New(message As String, variableId As String, innerException As Exception)
			MyBase.New(message, innerException)
			Me._variableId = variableId
		End Sub

		Private ReadOnly _variableId As String

		Public ReadOnly Property VariableId As String
			Get
				Return Me._variableId
			End Get
		End Property

	End Class

	''' <summary>
	''' Read-only IDictionary used to evaluate an expression against declared variable types only.
	''' The indexer answers typed zero values and records each distinct key read. It reports
	''' Contains as True for any key and Count as Integer.MaxValue. Mutating and enumerating members
	''' throw NotImplementedException.
	''' </summary>
	Public Class ExpressionDummyDictionary
		Implements IDictionary

		Private _vars As Dictionary(Of String, VariableDataType)
		Private _allKeys As New List(Of String)

		Public Sub New(ByVal vars As Dictionary(Of String, VariableDataType))
			_vars = vars
		End Sub

		''' <summary>
		''' With vars {"W": Whole_Number}, Item("W") returns 0 and adds "W" to the accessed keys
		''' once. Item("X") returns Nothing and is not recorded. A known key whose type is none of
		''' the three listed is still recorded but returns Nothing. Keys are compared by their
		''' ToString text.
		''' </summary>
		Default Public Property Item(key As Object) As Object Implements IDictionary.Item
			Get
				If _vars.ContainsKey(key.ToString) Then
					If Not _allKeys.Contains(key.ToString) Then
						_allKeys.Add(key.ToString)
					End If
					Select Case _vars.Item(key.ToString)
						Case VariableDataType.Text
							Return String.Empty
						Case VariableDataType.Whole_Number
							Return 0
						Case VariableDataType.Real_Number
							Return 0.0
					End Select
				Else
					Return Nothing
				End If
				Return Nothing
			End Get
			Set
				Throw New NotImplementedException
			End Set
		End Property

		Public ReadOnly Property Keys As ICollection Implements IDictionary.Keys
			Get
				Throw New NotImplementedException
			End Get
		End Property

		Public ReadOnly Property Values As ICollection Implements IDictionary.Values
			Get
				Throw New NotImplementedException
			End Get
		End Property

		Public ReadOnly Property IsReadOnly As Boolean Implements IDictionary.IsReadOnly
			Get
				Return True
			End Get
		End Property

		Public ReadOnly Property IsFixedSize As Boolean Implements IDictionary.IsFixedSize
			Get
				Return True
			End Get
		End Property

		Public ReadOnly Property Count As Integer Implements ICollection.Count
			Get
				Return Integer.MaxValue
			End Get
		End Property

		Public ReadOnly Property SyncRoot As Object Implements ICollection.SyncRoot
			Get
				Return Me
			End Get
		End Property

		Public ReadOnly Property IsSynchronized As Boolean Implements ICollection.IsSynchronized
			Get
				Return False
			End Get
		End Property

		Public Sub Add(key As Object, value As Object) Implements IDictionary.Add
			Throw New NotImplementedException
		End Sub

		Public Sub Clear() Implements IDictionary.Clear
			Throw New NotImplementedException
		End Sub

		Public Sub Remove(key As Object) Implements IDictionary.Remove
			Throw New NotImplementedException
		End Sub

		Public Sub CopyTo(array As Array, index As Integer) Implements ICollection.CopyTo
			Throw New NotImplementedException
		End Sub

		''' <summary>
		''' Answers True for every key, so a caller that checks Contains before reading always
		''' reaches the indexer, even for unknown keys.
		''' </summary>
		Public Function Contains(key As Object) As Boolean Implements IDictionary.Contains
			Return True
		End Function

		Public Function GetEnumerator() As IDictionaryEnumerator Implements IDictionary.GetEnumerator
			Throw New NotImplementedException
		End Function

		Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
			Throw New NotImplementedException
		End Function

		''' <summary>
		''' Exposes the list the indexer records into. Assigning a new list redirects later
		''' recording to it, which lets a caller reset the record between evaluations.
		''' </summary>
		Public Property AllAccessedKeys As List(Of String)
			Get
				Return _allKeys
			End Get
			Set(value As List(Of String))
				_allKeys = value
			End Set
		End Property

	End Class
End Namespace

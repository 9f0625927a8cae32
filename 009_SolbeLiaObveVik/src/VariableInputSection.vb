' Models an input bound to a variable section; GroupBoxSection's legacy conversion creates these
' from cw:Variable elements. Helpers report the enclosing group box's header, whether the input is
' unused, and which classifications refer to its variable, and the last of these walks the owning
' mode's classification tree. The display name comes from the bound variable when there is one.
' Legacy conversion turns cw:Command children into CommandSection objects.
Imports SolbeLia.Library.Common
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

Partial Public Class VariableInputSection
	Inherits UserInterfaceElementSection

#Region "Constructors"
	'----------------------------------------------------------------------------------------------------------------------------
	Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
		' Accepts any ProfileSection as the parent, unlike the sibling element sections, which
		' name a specific parent type.
		MyBase.New(parent, serializedSection)
	End Sub

	'----------------------------------------------------------------------------------------------------------------------------
	Public Sub New()
	End Sub

	'----------------------------------------------------------------------------------------------------------------------------
	Friend Sub New(e As XElement)
		MyBase.New(e)
	End Sub

#End Region

#Region "Properties"
	'----------------------------------------------------------------------------------------------------------------------------
	<IsProfileSectionReference()>
	Public Property Variable() As VariableSection
		Get
			' Holds a reference to a VariableSection stored under the key "Variable"; IsUnused,
			' DisplayName and ResolveUsedInClassifications all read it.
			Return TypedProperty(Of VariableSection)("Variable").TypedValue
		End Get
		Set(value As VariableSection)
			TypedProperty(Of VariableSection)("Variable").TypedValue = value
		End Set
	End Property

	'----------------------------------------------------------------------------------------------------------------------------
	Public Overrides ReadOnly Property IsBuiltinSection() As Boolean
		Get
			Return False
		End Get
	End Property


#End Region

#Region "Overrides"
	'----------------------------------------------------------------------------------------------------------------------------
	Protected Overrides Function CreateElement() As XElement
		' Each call makes a new GUID. NumberSequenceSection overrides this method to produce a
		' different element.
		Dim retval = <cw:Variable Id=<%= System.Guid.NewGuid().ToString() %>/>
		Return retval
	End Function

	'----------------------------------------------------------------------------------------------------------------------------
	Protected Overrides Sub ParseLegacyData()
		' Each cw:Command child becomes a CommandSection before the base conversion runs.
		ParseLegacyData(Of CommandSection)(Element.<cw:Command>, "Commands for {0}", Nothing)
		MyBase.ParseLegacyData()
	End Sub

	'----------------------------------------------------------------------------------------------------------------------------
	Public ReadOnly Property GroupBoxHeader() As String
		Get
			' Only the direct parent is checked: an input under any other parent, or nested deeper
			' inside a group box, gives "?".
			Dim groupBoxSection = TryCast(Parent, GroupBoxSection)

			If groupBoxSection Is Nothing Then Return "?"
			Return groupBoxSection.Header
		End Get
	End Property

	'----------------------------------------------------------------------------------------------------------------------------
	Public ReadOnly Property IsUnused() As Boolean
		Get
			' With no bound variable, the input counts as unused; otherwise the variable's own
			' IsUnused decides.
			Return Variable Is Nothing OrElse Variable.IsUnused
		End Get
	End Property

	'----------------------------------------------------------------------------------------------------------------------------
	''' <summary>
	''' Resolves the classifications that use a variable on this variable input out. 
	''' </summary>
	Public Function ResolveUsedInClassifications() As IEnumerable(Of ClassificationSectionBase)
		' Duplicates are filtered below, so each classification appears once, in the order it is
		' first reached.
		Dim retval = New List(Of ClassificationSectionBase)

		Dim resolver As Action(Of ProfileSection) = Nothing
		resolver =
		Sub(ByVal s As ProfileSection)
			' TypeOf also accepts subclasses of ClassificationVariableSection, unlike the exact
			' type test in UserInterfaceSection.AllVariableInputSections.
			If TypeOf s Is ClassificationVariableSection Then
				Dim cvs = DirectCast(s, ClassificationVariableSection)

				' Reference comparison. An input without a Variable matches nothing.
				If Variable IsNot Nothing AndAlso cvs.Variable Is Variable Then
					' The parent of a matching entry must be a ClassificationSectionBase, because
					' DirectCast throws otherwise.
					Dim cs = DirectCast(cvs.Parent, ClassificationSectionBase)
					If Not retval.Contains(cs) Then retval.Add(cs)
				End If
			End If

			' Recursion continues into every child even after a match, so nested classification
			' variables are checked too.
			For Each child In s.Children
				resolver(child)
			Next
		End Sub

		' Without a ModeSection ancestor, nothing is searched and an empty list is returned.
		Dim modeSection = FindParent(Of ModeSection)()
		If modeSection IsNot Nothing Then
			' The loop variable is typed ClassificationSectionBase, so each child of
			' Classifications is cast to it, and a child of another type raises an
			' InvalidCastException.
			For Each classification As ClassificationSectionBase In modeSection.Classifications.Children
				resolver(classification)
			Next
		End If

		Return retval
	End Function

	'----------------------------------------------------------------------------------------------------------------------------
	Public Overrides ReadOnly Property DisplayName() As String
		Get
			Dim variableSection = Variable
			' With no variable, the base class's display name is used. When the input is bound to
			' a variable shown as "Width", the input is also shown as "Width".
			If variableSection Is Nothing Then Return MyBase.DisplayName

			Return variableSection.DisplayName
		End Get
	End Property

#End Region
End Class
End Namespace

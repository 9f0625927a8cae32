' Decides which components in the tree end up checked, using omit rules read from a settings
' document plus a suppression rule, and writes the outcome into each component's IsChecked and
' IsLibraryComponent data. CreateRules fills OmitRules from the "LibraryComponentRules" setting.
' Terminate then walks the tree from RootComponent through DoOmit, which unchecks suppressed
' subtrees, unchecks or checks library components according to CheckLibraryComponents, and checks
' everything else. Checking or unchecking a component also sets the drawing components in
' FlattenedComponents whose parent is that component, so FlattenedComponents must be assigned
' before Terminate runs. Per-component pre- and post-processing are declined, so all the work
' happens in Terminate.
Imports System.ComponentModel

<ComponentProcessor()> _
Public Class ApplyComponentRulesProcessor
	Inherits ComponentProcessor

	''' <summary>
	''' When False, a component matched by an omit rule is unchecked along with its whole subtree;
	''' when True it is checked and its children are visited.
	''' </summary>
	Private _checkLibraryComponents As Boolean = False
	Private _includeSuppressedComponents As Boolean = True
	Private _flattened As ComponentCollection

	Public Sub New()
		MyBase.New(GetType(ApplyComponentRulesProcessor))
		Me.Description = "Component rule processor"
	End Sub

	Public Sub New(source As XElement)
		MyBase.New(source)
		Me.Description = "Component rule processor"
	End Sub

	Public Property CheckLibraryComponents As Boolean
		Get
			Return _checkLibraryComponents
		End Get
		Set(value As Boolean)
			_checkLibraryComponents = value
		End Set
	End Property

	Public Property IncludeSuppressedComponents As Boolean
		Get
			Return _includeSuppressedComponents
		End Get
		Set(value As Boolean)
			_includeSuppressedComponents = value
		End Set
	End Property

	Public Property FlattenedComponents As ComponentCollection
		Get
			Return _flattened
		End Get
		Set(value As ComponentCollection)
			_flattened = value
		End Set
	End Property

	Private _omitRules As New List(Of ComponentOmitRule)
	Public ReadOnly Property OmitRules As List(Of ComponentOmitRule)
		Get
			Return _omitRules
		End Get
	End Property

	''' <summary>
	''' Rebuilds OmitRules from the first Section named "General", reading its first Setting named
	''' "LibraryComponentRules", whose value holds entries separated by ";". An entry such as
	''' "{Parameter}{True}=Material=Steel" must split on "=" into exactly three parts and becomes a
	''' ParameterValueOmitRule. An entry such as "{Folder}=C:\Library" must split into exactly two
	''' parts and becomes a PathOmitRule. Entries with other prefixes or another count of "=" are
	''' dropped without notice.
	''' </summary>
	Public Sub CreateRules(element As XElement)

		Dim ns As XNamespace = XNamespace.Get("http://www.solbelia.com/Schemas/Settings.1.1.0.xsd")
		Dim sectionName As XName = ns.GetName("Sections")
		Dim sectionChildName As XName = ns.GetName("Section")
		Dim nsns As XNamespace = XNamespace.Get("")
		Dim nameAttribute As XName = nsns.GetName("Name")
		Dim settingsName As XName = ns.GetName("Settings")
		Dim settingName As XName = ns.GetName("Setting")

		' Cleared first, so a missing section or setting leaves no rules, and then no component is
		' matched as a library component.
		OmitRules.Clear()

		' find General section
		Dim generalSection = From s As XElement In element.Elements(sectionName).Elements(sectionChildName) Where CStr(s.Attribute(nameAttribute)) = "General"

		If generalSection.Count > 0 Then
			' find setting Omit
			Dim omitSetting = From s As XElement In generalSection(0).Elements(settingsName).Elements(settingName) Where CStr(s.Attribute(nameAttribute)) = "LibraryComponentRules"
			If omitSetting.Count > 0 Then
				Dim rules As String = omitSetting(0).Value
				If Not String.IsNullOrEmpty(rules) Then
					' split strings
					Dim strs As String() = rules.Split(New Char() {";"c})
					For Each str As String In strs

						If str.Trim().StartsWith("{Parameter}") Then
							' Parameter Rule
							Dim parameterRules As String() = str.Split(New Char() {"="c})
							If parameterRules.Count = 3 Then

								' case-insensitive
								Dim lastIndexCurlyOpen As Integer = parameterRules.First().LastIndexOf("{"c)
								Dim caseInsensitive As String = parameterRules.First().Substring(lastIndexCurlyOpen).Trim()
								Dim ignoreCase As String = caseInsensitive.Trim().Substring(1, caseInsensitive.Length - 2)
								Dim ic = False
								Boolean.TryParse(ignoreCase, ic)

								Dim parameterRule = New ParameterValueOmitRule()
								' name
								Dim nameTest As String = parameterRules(1).Trim()
								' value
								Dim valueTest As String = parameterRules(2).Trim()

								parameterRule.Add(nameTest, valueTest)
								parameterRule.CaseInsensitive = ic

								OmitRules.Add(parameterRule)
							End If
						ElseIf str.Trim().StartsWith("{Folder}") Then
							' Folder rule
							Dim pathRules As String() = str.Split(New Char() {"="c})
							If pathRules.Count = 2 Then
								Dim pathRule = New PathOmitRule()
								' name
								Dim fileName As String = pathRules(1).Trim()
								pathRule.BasePath = fileName

								OmitRules.Add(pathRule)
							End If
						End If
					Next
				End If
			End If
		End If

	End Sub

	Private Function SuppressedRuleApplies(component As Component) As Boolean
		Dim suppressedRule As New SuppressedOmitRule()
		suppressedRule.IncludeSuppressedComponents = IncludeSuppressedComponents

		Return suppressedRule.Omit(component)

	End Function

	''' <summary>
	''' Returns True as soon as any rule, in list order, omits the component; with no rules it
	''' always returns False.
	''' </summary>
	Private Function LibraryRuleApplies(component As Component) As Boolean

		For Each rule As ComponentOmitRule In _omitRules

			If rule.Omit(component) Then
				Return True
			End If
		Next

		Return False

	End Function

	Protected Overrides Sub Initialize()
		MyBase.Initialize

		ComponentProcessor.SetResult(Me, ComponentProcessorResult.Succesful)

	End Sub

	Protected Overrides Sub Terminate()
		MyBase.Terminate

		DoOmit(Me.RootComponent)

	End Sub

	''' <summary>
	''' Suppression wins over library matching. A suppressed component's subtree is unchecked
	''' without its children passing through DoOmit, so no descendant of it is marked as a library
	''' component. Library status is not inherited: each visited child is matched against the rules
	''' on its own. A component that matches no rule keeps any IsLibraryComponent value it already
	''' had, but it is treated here as non-library.
	''' </summary>
	Private Sub DoOmit(c As Component)
		Dim isLibraryComponent As Boolean = False
		Dim isSuppressed As Boolean = False

		If LibraryRuleApplies(c) Then
			c.Data.SetValue(ComponentProcessor.IsLibraryComponentProperty, True)
			' Read back after writing, so isLibraryComponent is True whenever a rule matched.
			isLibraryComponent = CBool(c.Data.GetValue(ComponentProcessor.IsLibraryComponentProperty))
		End If

		If SuppressedRuleApplies(c) Then
			isSuppressed = True
		End If

		If isSuppressed Then
			' uncheck this component & related drawing component
			UnCheckOmitted(c)
		Else

			If isLibraryComponent Then
				If Not CheckLibraryComponents Then
					' uncheck. This is to ensure that any checked parent components are
					' undone.
					UnCheckOmitted(c)
				Else
					' check this component & related drawing component & children. The check on material components is necessary here
					' When the Component Tree has been altered (like mirrored variants) it can have library components below other components, like
					' Normal System > Normal System Mirrored > Colum. Column is a komponent and will be ticked, however if the parent is unticked, the column if normally 
					' not enumerated and will stay ticked.
					CheckComponent(c)
					For Each cc As Component In c.ChildComponents
						DoOmit(cc)
					Next

				End If

			Else
				' check this component & related drawing component
				' check children
				CheckComponent(c)
				For Each cc As Component In c.ChildComponents
					DoOmit(cc)
				Next
			End If
		End If

	End Sub

	''' <summary>
	''' Clears IsChecked on c, on its related drawing components and on every descendant, whatever
	''' DoOmit would have decided for those descendants.
	''' </summary>
	Private Sub UnCheckOmitted(c As Component)
		c.Data.SetValue(ComponentProcessor.IsCheckedProperty, False)
		SetIsCheckedRelatedDrawingComponents(c, False)

		For Each cc As Component In c.ChildComponents
			UnCheckOmitted(cc)
		Next

	End Sub

	Private Sub CheckComponent(c As Component)

		' only check if not a drawing. Drawing components ar econtrolled by the
		' drawing template and the setting in CPL
		If Not ((c.Type And ComponentType.DrawingComponent) = ComponentType.DrawingComponent) Then
			c.Data.SetValue(ComponentProcessor.IsCheckedProperty, True)
		Else
			c.Data.SetValue(ComponentProcessor.IsCheckedProperty, False)
		End If

		SetIsCheckedRelatedDrawingComponents(c, True)

	End Sub

	Private Sub SetIsCheckedRelatedDrawingComponents(c As Component, isChecked As Boolean)

		' Scans the whole flattened list on every call and matches the parent by reference.
		Dim relatedDrawingComponents As IEnumerable(Of Component) = From ccc As Component In FlattenedComponents Where ccc.ParentComponent Is c And ((ccc.Type And ComponentType.Drawing) = ComponentType.Drawing)

		For Each ccc As Component In relatedDrawingComponents
			ccc.Data.SetValue(ComponentProcessor.IsCheckedProperty, isChecked)
		Next

	End Sub

	Protected Overrides Function ShouldPostProcessComponent(component As Component) As Boolean
		Return False
	 End Function

	Protected Overrides Function ShouldPreProcessComponent(component As Component) As Boolean
		Return False
	End Function

End Class

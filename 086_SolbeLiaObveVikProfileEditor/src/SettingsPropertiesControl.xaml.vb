' A WPF panel edits two settings of a profile's "General" section: library component rules and
' special attribute mappings. It also lists the profile's file-name and directory-name definitions
' for binding. When the DataContext changes to a ProfileEditor, UpdateDefinitions makes sure a
' default file-name definition exists and publishes both definition lists. ReadSettings then
' parses the semicolon-separated setting strings into the observable Rules and SpecialAttributes
' collections. The add and remove buttons change these collections and at once write them back
' through UpdateSettings, which stores each collection's ToString text.
#Region "Imports"

Imports System
Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Controls
Imports System.Diagnostics
Imports System.Xml.Linq
Imports System.Windows.Markup
Imports System.Text

Imports SolbeLia.Library.Xml

Imports <xmlns:fn="http://www.solbelia.com/Schemas/Cad/FileNames.1.2.0.xsd">

#End Region

Partial Public Class SettingsPanel

#Region "Properties"

	''' <summary>
	''' These dependency properties default to Nothing, so ReadSettings and the add handlers create
	''' the collections on first use; bindings follow the values through these properties.
	''' </summary>
	Public Shared ReadOnly SpecialAttributesProperty As DependencyProperty = _
	DependencyProperty.Register("SpecialAttributes", GetType(IEnumerable), GetType(SettingsPanel), New FrameworkPropertyMetadata(Nothing))

	Public Shared ReadOnly RulesProperty As DependencyProperty = _
	DependencyProperty.Register("Rules", GetType(IEnumerable), GetType(SettingsPanel), New FrameworkPropertyMetadata(Nothing))

	''' <summary>
	''' Definitions and DirectoryDefinitions are set only by UpdateDefinitions; their CLR wrappers
	''' below are read-only.
	''' </summary>
	Public Shared ReadOnly DefinitionsProperty As DependencyProperty = _
	DependencyProperty.Register("Definitions", GetType(IEnumerable), GetType(SettingsPanel), New FrameworkPropertyMetadata(Nothing))

	Public Shared ReadOnly DirectoryDefinitionsProperty As DependencyProperty = _
	DependencyProperty.Register("DirectoryDefinitions", GetType(IEnumerable), GetType(SettingsPanel), New FrameworkPropertyMetadata(Nothing))

#End Region

#Region "Constructors"

	Public Sub New()
		InitializeComponent()
	End Sub

#End Region

#Region "Methods"

	Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
		' Both the definition lists and the parsed settings are rebuilt each time a new
		' DataContext arrives, before base handling runs.
		If e.Property Is DataContextProperty Then
			UpdateDefinitions()
			ReadSettings()
		End If
		MyBase.OnPropertyChanged(e)
	End Sub

	Private Sub UpdateDefinitions()

		' TryCast means a DataContext that is not a ProfileEditor leaves the definition lists as
		' they were.
		Dim editor As ProfileEditor = TryCast(DataContext, ProfileEditor)
		If editor IsNot Nothing Then
			Dim root As XElement = editor.Profile.Document.Root

			' Determine the number of filename definitions.
			Dim xfnElements As IEnumerable(Of XElement) = From e In root...<fn:FileNameDefinition> Where e.@Id = "DefaultFileNameDefinition"
			Dim count As Integer = xfnElements.Count()
			' If no definition has this Id, one is appended to the first FileNameDefinitions
			' element, which changes the profile document itself; First() throws when the document
			' has no such element.
			If count = 0 Then
				' Add it to the first filename definitions.
				Dim fns As XElement = (From e In root...<fn:FileNameDefinitions>).First()
				fns.Add(<fn:FileNameDefinition Id="DefaultFileNameDefinition" Name="Let SolidWorks create file name" Description="Let SolidWorks create file name"/>)
			End If

			' Read definitions.
			Dim definitionItems = From e In root...<fn:FileNameDefinition> Select New With {.Name = e.@Name, .Id = e.@Id}
			' The anonymous Name/Id objects are copied into an array, so later document edits do
			' not show up until this method runs again.
			SetValue(DefinitionsProperty, definitionItems.ToArray())

			Dim directoryDefinitionItems = (From e In root...<fn:DirectoryNameDefinition> Select New With {.Name = e.@Name, .Id = e.@Id}).ToList()
			' A blank entry at index 0 lets a bound selector pick no directory definition; two
			' definitions in the document give an array of three.
			directoryDefinitionItems.Insert(0, New With {.Name = "", .Id = ""})
			SetValue(DirectoryDefinitionsProperty, directoryDefinitionItems.ToArray())

		End If
	End Sub

	Private Sub ReadSettings()
		If DataContext Is Nothing Then
			Exit Sub
		End If

		' Unlike UpdateDefinitions, this DirectCast throws if the DataContext is some other type.
		Dim editor As ProfileEditor = DirectCast(DataContext, ProfileEditor)

		' Library Component Rules.
		Dim libraryComponentRules As String = String.Empty
		Dim hasLibraryComponentRules As Boolean = False
		' Any exception from the lookup, such as a missing section or setting, leaves
		' hasLibraryComponentRules False; the collection below is still cleared.
		Try
			libraryComponentRules = editor.Profile.Settings.Sections.Item("General").Settings.Item("LibraryComponentRules").Value
			hasLibraryComponentRules = True
		Catch ex As Exception
			' Setting not found.
		End Try

		' The existing collection is reused and cleared, so bound lists keep the same instance and
		' lose the previous profile's entries.
		If (Me.Rules Is Nothing) Then
			Me.Rules = New RulesCollection()
		End If
		Rules.Clear()

		If hasLibraryComponentRules Then
			Try
				' Each piece gets its own Try, so one unparsable rule is skipped without dropping
				' the rest.
				Dim ruleStrings() As String = libraryComponentRules.Split(New Char() {";"c})
				For Each ruleString As String In ruleStrings
					Try		' To parse the rule, possibly adding the rule if the parse succeeds.
						Dim rule As LibraryRule = LibraryRule.Parse(ruleString)
						' The rule might be empty, having only a comment.
						If rule IsNot Nothing Then
							Rules.Add(rule)
						End If
					Catch ex As Exception
						' Very well, do not add that rule.
					End Try
				Next
			Catch ex As Exception
				' Reached only when something outside the per-rule Try throws.
				Trace.WriteLine("Could not read library component rule settings.")
			End Try
		End If

		' Special Attributes.
		Dim specialAttributesSetting As String = String.Empty
		Dim hasSpecialAttributes As Boolean = False
		Try
			specialAttributesSetting = editor.Profile.Settings.Sections.Item("General").Settings.Item("SpecialAttributes").Value
			hasSpecialAttributes = True
		Catch ex As Exception
			' Setting not found.
		End Try

		If (Me.SpecialAttributes Is Nothing) Then
			Me.SpecialAttributes = New SpecialAttributeCollection()
		End If
		SpecialAttributes.Clear()

		If hasSpecialAttributes Then
			Try
				' With the format written by SpecialAttributeCollection, "Mass = Weight;" plus
				' line breaks splits into "Mass = Weight" and a whitespace piece; Parse returns
				' Nothing for the latter, so it is skipped.
				Dim attributeStrings() As String = specialAttributesSetting.Split(New Char() {";"c})
				For Each attributeString As String In attributeStrings
					Try		' To parse the info, possibly adding the info if the parse succeeds.
						Dim specialAttribute As SpecialAttributeInfo = SpecialAttributeInfo.Parse(attributeString)
						' The info might be empty, having only a comment.
						If specialAttribute IsNot Nothing Then
							SpecialAttributes.Add(specialAttribute)
						End If
					Catch ex As Exception
						' Very well, do not add that info.
					End Try
				Next
			Catch ex As Exception
				Trace.WriteLine("Could not read special attribute settings.")
			End Try
		End If

	End Sub

	''' <summary>
	''' This method has no Try, unlike ReadSettings, so a missing section or setting raises its
	''' exception into the calling click handler.
	''' </summary>
	Private Sub UpdateSettings()
		Dim editor As ProfileEditor = DirectCast(DataContext, ProfileEditor)
		' Both settings are rewritten in full on every change, using the collections' ToString
		' formats.
		editor.Profile.Settings.Sections.Item("General").Settings.Item("LibraryComponentRules").Value = Rules.ToString()
		editor.Profile.Settings.Sections.Item("General").Settings.Item("SpecialAttributes").Value = SpecialAttributes.ToString()
	End Sub

	Public Property SpecialAttributes() As SpecialAttributeCollection
		Get
			Return DirectCast(GetValue(SpecialAttributesProperty), SpecialAttributeCollection)
		End Get
		Set(ByVal value As SpecialAttributeCollection)
			SetValue(SpecialAttributesProperty, value)
		End Set
	End Property

	Public Property Rules() As RulesCollection
		Get
			Return DirectCast(GetValue(RulesProperty), RulesCollection)
		End Get
		Set(ByVal value As RulesCollection)
			SetValue(RulesProperty, value)
		End Set
	End Property

	Public ReadOnly Property Definitions() As IEnumerable
		Get
			Return DirectCast(GetValue(DefinitionsProperty), IEnumerable)
		End Get
	End Property

	Public ReadOnly Property DirectoryDefinitions() As IEnumerable
		Get
			Return DirectCast(GetValue(DirectoryDefinitionsProperty), IEnumerable)
		End Get
	End Property

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' The collection is created here in case ReadSettings never ran; the dialog shares this
    ''' panel's DataContext.
    ''' </summary>
    Private Sub ButtonAddPropertyRule_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonAddPropertyRule.Click
        If Me.Rules Is Nothing Then
            Me.Rules = New RulesCollection()
        End If

        Dim dialog As New ParameterRuleDialog
        dialog.DataContext = DataContext

        dialog.ShowDialog()
        ' DialogResult is a nullable Boolean; a dialog closed without a result counts as False, so
        ' nothing is added or saved.
        If dialog.DialogResult Then
            Dim rule As ParameterRuleInfo = dialog.Result()
            Rules.Add(rule)
            UpdateSettings()
        End If
    End Sub

    Private Sub ButtonAddFolderRule_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonAddFolderRule.Click
        If Me.Rules Is Nothing Then
            Me.Rules = New RulesCollection()
        End If

        Dim dialog As New FolderRuleWindow
        dialog.DataContext = DataContext

        dialog.ShowDialog()
        If dialog.DialogResult Then
            Dim rule As FolderRuleInfo = dialog.Result()
            Rules.Add(rule)
            UpdateSettings()
        End If
	End Sub

	Private Sub ButtonRemoveRule_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonRemoveRule.Click
		' Nothing selected means nothing is removed and the settings are not rewritten.
		Dim rule As Object = RulesListBox.SelectedItem
		If rule IsNot Nothing Then
			Rules.Remove(rule)
			UpdateSettings()
		End If
	End Sub

	Private Sub SettingsPropertiesControl_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
	End Sub

	Private Sub ButtonAddSpecialAttribute_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonAddSpecialAttribute.Click
		If Me.SpecialAttributes Is Nothing Then
			Me.SpecialAttributes = New SpecialAttributeCollection()
		End If

		' Unlike the rule dialogs, this window is given no DataContext.
		Dim dialog As New SpecialAttributeWindow
		dialog.ShowDialog()
		If dialog.DialogResult Then
			Dim info As SpecialAttributeInfo = dialog.Info()
			SpecialAttributes.Add(info)
			UpdateSettings()
		End If
	End Sub

	Private Sub ButtonRemoveSpecialAttribute_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonRemoveSpecialAttribute.Click
		Dim selectedAttribute As Object = SpecialAttributesListBox.SelectedItem
		If selectedAttribute IsNot Nothing Then
			SpecialAttributes.Remove(selectedAttribute)
			UpdateSettings()
		End If
	End Sub

#End Region

End Class

''' <summary>
''' An observable list of rules whose text form is the stored setting.
''' </summary>
Public Class RulesCollection
	Inherits ObjectModel.ObservableCollection(Of LibraryRule)

	''' <summary>
	''' Each rule is written as its text, ";" and two line breaks (vbNewLine plus AppendLine's own);
	''' an empty collection yields an empty string.
	''' </summary>
	Public Overrides Function ToString() As String
		Dim sb As New Text.StringBuilder
		For Each rule As LibraryRule In Me
			sb.AppendLine(rule.ToString & ";" & vbNewLine)
		Next
		Return sb.ToString()
	End Function
End Class

Public Class SpecialAttributeCollection
	Inherits ObjectModel.ObservableCollection(Of SpecialAttributeInfo)

	''' <summary>
	''' Same layout as RulesCollection: "Mass = Weight;" followed by two line breaks per entry.
	''' </summary>
	Public Overrides Function ToString() As String
		Dim sb As New Text.StringBuilder
		For Each info As SpecialAttributeInfo In Me
			sb.AppendLine(info.ToString() & ";" & vbNewLine)
		Next
		Return sb.ToString()
	End Function
End Class

''' <summary>
''' One mapping from an attribute name to a custom property name, read from and written to
''' "attribute = property" text.
''' </summary>
Public Class SpecialAttributeInfo

	Public Property SwAttribute() As String
		Get
			Return _swAttribute
		End Get
		Set(ByVal value As String)
			_swAttribute = value
		End Set
	End Property
	Private _swAttribute As String

	Public Property CustomPropertyName() As String
		Get
			Return _customPropertyName
		End Get
		Set(ByVal value As String)
			_customPropertyName = value
		End Set
	End Property
	Private _customPropertyName As String

	Public Shared Function Parse(ByVal s As String) As SpecialAttributeInfo
		' Only exactly two parts are accepted: "Mass = Weight" gives "Mass" and "Weight" after
		' trimming, while "a=b=c" (three parts) or a blank piece (one part) returns Nothing.
		Dim parts() As String = s.Split(New Char() {"="c})
		If parts.Count() <> 2 Then
			Return Nothing
		End If

		Dim info As New SpecialAttributeInfo
		info.SwAttribute = parts(0).Trim()
		info.CustomPropertyName = parts(1).Trim()
		Return info
	End Function

	Public Overrides Function ToString() As String
		' The output parses back through Parse to the same two trimmed values, as long as neither
		' value contains "=".
		Return SwAttribute & " = " & CustomPropertyName
	End Function

	''' <summary>
	''' Display text for list bindings; it mirrors ToString unless a subclass overrides it.
	''' </summary>
	Public Overridable ReadOnly Property DisplayName() As String
		Get
			Return ToString()
		End Get
	End Property

End Class

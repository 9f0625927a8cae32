Imports System.Xml.Linq
Imports SolbeLia.ObveVik
Imports SolbeLia.Library
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik

	<ParentSectionType(GetType(ClassificationSectionBase))>
	Partial Public Class ClassificationSection
		Inherits ClassificationSectionBase

#Region "Constructors"

		Sub New(parent As ClassificationSection, serializedSection As SerializedProfileSection)
			MyBase.New(parent, serializedSection)
		End Sub

		Public Sub New()
		End Sub

		Friend Sub New(element As XElement)
			MyBase.New(element)
		End Sub


#End Region

		Public ReadOnly Property Rules As ClassificationRulesSection
			Get
				Return _rules
			End Get
		End Property

#Region "Override Properties"

		Public Overrides ReadOnly Property IsBuiltinSection As Boolean
			Get
				Return False
			End Get
		End Property

		Public Overrides Function AppliesTo(selection As Interfaces.Cad.ISelection, logger As Interfaces.Application.ILogger) As Boolean
			logger.LogVerbose("Evaluating classification {0} {1}...", Id, Name)
			If selection Is Nothing Then
				Using New TraceCategory()
					Trace.TraceWarning("Cannot evaluate classification. Selection is null.")
				End Using
				logger.LogVerbose("No logger, result = False")
				Return False
			End If
			' Evaluate parents first
			Dim parent As ClassificationSectionBase = FindParent(Of ClassificationSectionBase)()
			' Own rules are never evaluated when the parent classification rejects the selection.
			If Not parent.AppliesTo(selection, logger) Then
				' Parent classification doesn't apply.
				logger.LogVerbose("Parent does not apply, result = False")
				Return False
			End If
			' These rules are combined with OR logic.
			Dim result As Boolean
			' Find all child rules.
			Dim childRules = Rules.FindChildren(Of ClassificationRuleSectionBase)(Nothing)
			If childRules.Count = 0 Then
				logger.LogVerbose("No rules, result = False")
				' A classification with no rules never applies.
				Return False
			End If
			For Each rule As ClassificationRuleSectionBase In childRules
				' UseParent tests the selection's parent instead of the selection itself. This is
				' decided separately for each rule.
				Dim selectionToUse = selection
				If rule.UseParent Then
					selectionToUse = selection.Parent
				End If
				If rule.NotOperator Then
					' NotOperator inverts only this rule's result before it is OR-ed in. Every
					' rule is still evaluated after one matches, because Or does not
					' short-circuit.
					result = result Or Not rule.AppliesTo(selectionToUse, logger)
				Else
					result = result Or rule.AppliesTo(selectionToUse, logger)
				End If
			Next
			logger.LogVerbose("Rule result = {0}", result)
			Return result
		End Function

		Public Overrides Function ResolveReferencedParameterPaths() As List(Of String)
			Dim referencedParameterPaths As List(Of String) = MyBase.ResolveReferencedParameterPaths()

			For Each rule As ClassificationRuleSectionBase In Rules.FindChildren(Of ClassificationRuleSectionBase)(Nothing)
				referencedParameterPaths.AddRange(rule.ReferencedParameterPaths)
			Next


			Return referencedParameterPaths
		End Function
#End Region

		Protected Overrides Function CreateElement() As XElement
			' Each default element gets a fresh Guid, so new classifications never share an Id.
			Dim element As XElement = <cw:Classification Id=<%= Guid.NewGuid().ToString() %> xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd" xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
										  <var:Variables/>
										  <cw:DerivedClassifications/>
										  <cw:Rules/>
									  </cw:Classification>
			Return element
		End Function

		Public Overrides ReadOnly Property IsStatic As Boolean
			Get
				Dim childRules = Rules.FindChildren(Of ClassificationRuleSectionBase)(Nothing)
				For Each rule As ClassificationRuleSectionBase In childRules
					If Not rule.IsStatic Then
						Return False
					End If
				Next
				' Static only if every rule is static and the base agrees. With no rules, the base
				' decides.
				Return MyBase.IsStatic
			End Get
		End Property

		Friend Function GetReferencedClassifications() As IEnumerable(Of ClassificationSectionBase)
			Return GetReferencedClassifications(New HashSet(Of ClassificationSection) From {Me})
		End Function

		Private Function GetReferencedClassifications(visited As HashSet(Of ClassificationSection)) As IEnumerable(Of ClassificationSectionBase)
			Dim list As List(Of ClassificationSectionBase) = New List(Of ClassificationSectionBase)()
			' Referenced classifications are collected transitively: each match's own references
			' are appended after its first appearance; later appearances are not followed again, so a
			' cycle ends. The same classification can appear more than once.
			For Each ruleElement As XElement In Element.<cw:ClassificationRule>
				Dim refId = ruleElement.@ClassificationRef
				' Only siblings under the same parent are matched, by Id against the
				' ClassificationRef attribute.
				Dim classifications = Parent.Children.Where(Function(c) CType(c, ClassificationSectionBase).Id = refId).Select(Function(c) CType(c, ClassificationSectionBase))
				For Each classification In classifications
					list.Add(classification)
					Dim section = TryCast(classification, ClassificationSection)
					If section IsNot Nothing AndAlso visited.Add(section) Then
						list.AddRange(section.GetReferencedClassifications(visited))
					End If
				Next
			Next
			Return list
		End Function

#Region "Create Section Features/Feedback"

		Public Overrides Sub CreateChildren()
			MyBase.CreateChildren()
			' Rules stays Nothing until this runs, so AppliesTo and IsStatic depend on
			' CreateChildren having been called.
			_rules = MyBase.AddChild(Of ClassificationRulesSection)(Nothing, Nothing, Nothing)
		End Sub

#End Region

		Public Overrides ReadOnly Property ClassificationBitmask As Interfaces.Cad.ClassificationBitmask
			Get
				' The bitmask always comes from the parent classification.
				Return CType(Parent, ClassificationSectionBase).ClassificationBitmask
			End Get
		End Property


		Protected Overrides Sub ParseLegacyData()
			MyBase.ParseLegacyData()
			Dim rulesElement As XElement = Element.<cw:Rules>.FirstOrDefault()
			If rulesElement IsNot Nothing Then
				' Migrate legacy classification rules.
				Dim feature As UserDefinedFeatureSection = CreatedByFeature.FindParent(Of UserDefinedFeatureSection)()
				' Every migrated rule gets the same feature, which is captured once before the
				' loop.
				Dim getFeature As Func(Of UserDefinedFeatureSection) = Function() feature
				' Elements with any other name are not turned into rule sections. Each rule element is
				' taken out of the legacy element first, so its feature holds the element itself.
				For Each ruleElement As XElement In rulesElement.Elements().ToArray()
					ruleElement.Remove()
					Dim ruleName = ruleElement.Name.LocalName
					If ruleName = "DirectoryNameRule" Then
						Rules.AddChild(Of DirectoryRuleSection)(getFeature, Nothing, ruleElement)
					ElseIf ruleName = "VariableRule" Then
						' Due to legacy "bug", the operator attribute might be missing.
						Dim operatorAttribute As XAttribute = ruleElement.Attribute("Operator")
						If operatorAttribute Is Nothing Then
							' Defaulting the missing Operator to Equals before the rule section
							' reads the element keeps older rules loadable.
							ruleElement.Add(New XAttribute("Operator", VariableRuleSection.VariableRuleOperator.Equals.ToString()))
						End If
						Rules.AddChild(Of VariableRuleSection)(getFeature, Nothing, ruleElement)
					ElseIf ruleName = "ClassificationRule" Then
						Rules.AddChild(Of ClassificationRuleSection)(getFeature, Nothing, ruleElement)
					ElseIf ruleName = "InternallySavedComponentRule" Then
						Rules.AddChild(Of InternallySavedComponentRuleSection)(getFeature, Nothing, ruleElement)
					End If
				Next
				' Next, we should get rid of the legacy rules element so that it is not parsed twice.
				rulesElement.Remove()
			End If
			' Push user input to the bottom, so that new rules are added to the end of the rule collection.
			If CreatedByFeature.Index < 4 Then
				' For example, an index of 1 becomes 5, so these rules sort after the first four
				' entries.
				CreatedByFeature.Index += 4
			End If
		End Sub

	End Class

End Namespace

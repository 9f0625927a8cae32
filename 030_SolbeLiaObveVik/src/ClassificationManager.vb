' Loads classifications from an XML profile and reports which of them apply to a CAD selection.
' ClassificationManager.Parse reads each matching child element and hands it to
' Classification.Parse. That method reads the Id, Name and Description attributes and turns each
' child element into a Rule chosen by its local name. Every rule receives the manager being built.
' GetClassifications asks each stored classification whether any of its rules applies to the
' selection.
Imports SolbeLia.Interfaces.Cad


Public Class ClassificationManager
	Private _classifications As New ClassificationDictionary()

	Sub New()
	End Sub

	''' <summary>
	''' Returns the live dictionary rather than a copy, so callers can add or remove classifications
	''' directly.
	''' </summary>
	Public ReadOnly Property ClassificationList() As ClassificationDictionary
           Get
               Return _classifications
           End Get
       End Property


       ''' <summary>
       ''' Builds a new list on each call, which is empty when no classification matches, so callers
       ''' never receive Nothing.
       ''' </summary>
       Public Function GetClassifications(selection As ISelection) As IEnumerable(Of Classification)
           Dim f As New List(Of Classification)()
           For Each classification As Classification In _classifications.Values
               If classification.AppliesTo(selection) Then
                   f.Add(classification)
               End If
           Next

           Return f
       End Function


	Public Shared Function Parse(ByVal element As System.Xml.Linq.XElement) As ClassificationManager
		Dim ns As System.Xml.Linq.XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"
		Dim elementName As System.Xml.Linq.XName = ns.GetName("Classification")

		Dim manager As New ClassificationManager()

		' Only direct children whose namespace and local name both match are read, and any other
		' child is ignored.
		For Each childElement As System.Xml.Linq.XElement In element.Elements(elementName)
			Dim child As Classification = Classification.Parse(manager, childElement)
			' Dictionary.Add throws ArgumentException on a repeated Id and ArgumentNullException
			' when the Id attribute is missing, which aborts the whole parse.
			manager._classifications.Add(child.Id, child)

		Next

		Return manager
	End Function

End Class

Public Class ClassificationDictionary
	Inherits Dictionary(Of String, Classification)

	Sub New()

	End Sub

End Class

Public Class Classification

#Region "Public readonly properties"

	Public ReadOnly Property Id() As String
		Get
			Return _id
		End Get
	End Property

	Public ReadOnly Property Name() As String
		Get
			Return _name
		End Get
	End Property

	Public ReadOnly Property Description() As String
		Get
			Return _description
		End Get
	End Property

	Public ReadOnly Property Rules() As RuleList
		Get
			Return _rules
		End Get
	End Property

#End Region

#Region "Private Variables"

	Private _id As String
	Private _name As String
	Private _description As String
	Private _rules As New RuleList()

#End Region

	Sub New()

	End Sub

	''' <summary>
	''' The manager is passed on to each rule while it is still being filled, so during parsing it
	''' holds only the classifications read before this one.
	''' </summary>
	Public Shared Function Parse(ByVal classificationManager As ClassificationManager, ByVal element As System.Xml.Linq.XElement) As Classification
		Dim result As New Classification()
		' The manager keys the classification by this Id.
		result._id = element.@Id
		result._name = element.@Name
		result._description = element.@Description

		' Every recognised child element becomes a rule, whatever its namespace, because
		' Rule.Parse matches on the local name alone.
		For Each ruleElement As System.Xml.Linq.XElement In element.Elements()
			Dim parsedRule As Rule = Rule.Parse(classificationManager, ruleElement)
			' Unrecognised child elements come back as Nothing and are skipped, so the rule list
			' holds only the known rule kinds.
			If parsedRule IsNot Nothing Then
				result.Rules.Add(parsedRule)
			End If
		Next

		Return result
	End Function


	''' <returns>True if any rule applies</returns>
	Public Function AppliesTo(ByVal selection As ISelection) As Boolean

		' With no rules the result stays False, so an empty classification never applies.
		Dim f = False

           For Each rule As Rule In _rules
               ' Or does not short-circuit, so every rule is evaluated even after one has already
               ' returned True.
               f = f Or rule.AppliesTo(selection)
           Next

		Return f

	End Function


End Class

Public Class RuleList
	Inherits List(Of Rule)

	Sub New()
	End Sub

End Class

Public MustInherit Class Rule

	''' <summary>
	''' Each subclass in this file returns False for any selection, so with these rules
	''' GetClassifications returns an empty list.
	''' </summary>
	MustOverride Function AppliesTo(selection As ISelection) As Boolean

	''' <summary>
	''' Set once by the constructor and exposed read-only, linking each rule back to the manager
	''' that parsed it.
	''' </summary>
	Private _classificationManager As ClassificationManager

	Protected Sub New(classificationManager As ClassificationManager)
		_classificationManager = classificationManager
	End Sub

	Public ReadOnly Property ClassificationManager() As ClassificationManager
		Get
			Return _classificationManager
		End Get
	End Property

	''' <summary>
	''' Only the element name selects the rule type, and its attributes and children are not read.
	''' </summary>
	Public Shared Function Parse(ByVal classificationManager As ClassificationManager, ByVal element As System.Xml.Linq.XElement) As Rule
		Select Case element.Name.LocalName
			Case "SelectionTypeRule"
				Return New SelectionTypeRule(classificationManager)
			Case "DirectoryNameRule"
				Return New DirectoryNameRule(classificationManager)
			Case "VariableRule"
				Return New VariableRule(classificationManager)
			' Both spellings of the element name produce a ClassificationRule.
			Case "ClassificationRule", "ClassifiactionRule"
				Return New ClassificationRule(classificationManager)
			Case Else
		End Select

		' Returned for any name not listed above, which Classification.Parse treats as "no rule".
		Return Nothing
	End Function

End Class

Public Class SelectionTypeRule
	Inherits Rule
	Sub New(classificationManager As ClassificationManager)
		MyBase.New(classificationManager)
	End Sub

	Public Overrides Function AppliesTo(ByVal selection As Interfaces.Cad.ISelection) As Boolean

           Return False

       End Function
End Class

Public Class DirectoryNameRule
	Inherits Rule
	Sub New(classificationManager As ClassificationManager)
		MyBase.New(classificationManager)
	End Sub

	Public Overrides Function AppliesTo(ByVal selection As Interfaces.Cad.ISelection) As Boolean

           Return False

       End Function
End Class

Public Class VariableRule
	Inherits Rule
	Sub New(classificationManager As ClassificationManager)
		MyBase.New(classificationManager)
	End Sub

	Public Overrides Function AppliesTo(ByVal selection As Interfaces.Cad.ISelection) As Boolean

           Return False

       End Function
End Class

Public Class ClassificationRule
	Inherits Rule
	Sub New(classificationManager As ClassificationManager)
		MyBase.New(classificationManager)
	End Sub

	Public Overrides Function AppliesTo(ByVal selection As Interfaces.Cad.ISelection) As Boolean

           Return False

       End Function
End Class

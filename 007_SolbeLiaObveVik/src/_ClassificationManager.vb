' Builds classifications from a profile XML element and matches them against component presenters.
' Parse creates the manager, parses each Classification child into a dictionary keyed by its Id,
' and GetClassifications returns those whose AppliesTo accepts a given presenter. Rules form a
' small class hierarchy chosen by element name through Rule.Parse, each keeping its XML element
' and the manager it belongs to. Because presenter constructors call GetClassifications, the
' manager must be filled before presenters are created, and a presenter keeps the list it received
' at construction.
Imports System.Reflection
Imports System.Xml.Linq
Imports SolbeLia.ObveVik.Mockup

Namespace SolbeLia.ObveVik
    Public Class ClassificationManager

        ''' <summary>
        ''' Keyed by classification Id; filled only by Parse.
        ''' </summary>
        Private _classifications As ClassificationDictionary
        Sub New()
            _classifications = New ClassificationDictionary
        End Sub

        Public ReadOnly Property ClassificationList As ClassificationDictionary
            Get
                Return _classifications
            End Get
        End Property

        ''' <summary>
        ''' Walks every classification in dictionary order and returns a new list of matches, which
        ''' is empty when none apply or the dictionary is empty.
        ''' </summary>
        Public Function GetClassifications(ByVal selection As ComponentPresenter) As IEnumerable(Of Classification)
            Dim result As New List(Of Classification)
            For Each candidate In _classifications.Values
                If candidate.AppliesTo(selection) = True Then result.Add(candidate)
            Next
            Return result
        End Function

        Public Shared Function Parse(ByVal element As XElement) As ClassificationManager
            Dim result As New ClassificationManager
            Dim ns As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"

            ' Only direct child elements named Classification in the profile namespace are read;
            ' anything else is ignored.
            For Each item In element.Elements(ns.GetName("Classification"))
                ' The manager under construction is handed to each classification while its
                ' dictionary is still being filled.
                Dim itemToAdd = Classification.Parse(result, item)
                ' Dictionary.Add throws ArgumentException on a duplicate Id, which aborts the
                ' whole parse.
                result._classifications.Add(itemToAdd.Id, itemToAdd)
            Next
            Return result
        End Function
    End Class

    Public Class ClassificationDictionary
        Inherits Dictionary(Of String, Classification)

    End Class

    Public Class RuleList
        Inherits List(Of Rule)

    End Class

    ''' <summary>
    ''' Base for all rules; it holds the rule's XML element for subclasses to read its settings and
    ''' the manager the rule was parsed for.
    ''' </summary>
    Public MustInherit Class Rule

        Private _element As XElement
        Private _classificationManager As ClassificationManager

        MustOverride Function AppliesTo(ByVal selection As Mockup.ComponentPresenter) As Boolean
        Protected Sub New(ByVal classificationManager As ClassificationManager, ByVal element As XElement)
            _classificationManager = classificationManager
            _element = element
        End Sub

        Protected ReadOnly Property Element As XElement
            Get
                Return _element
            End Get
        End Property

        Public ReadOnly Property ClassificationManager As ClassificationManager
            Get
                Return _classificationManager
            End Get
        End Property

        ''' <summary>
        ''' Chooses the rule subclass from the element's local name, ignoring its namespace; any
        ''' other name yields Nothing, so callers must expect a missing rule.
        ''' </summary>
        Public Shared Function Parse(ByVal classificationManager As ClassificationManager, ByVal element As XElement) As Rule
            Select Case element.Name.LocalName
                Case "SelectionTypeRule" : Return New SelectionTypeRule(classificationManager, element)
                Case "DirectoryNameRule" : Return New DirectoryNameRule(classificationManager, element)
                Case "VariableRule" : Return New VariableRule(classificationManager, element)
                Case "ClassificationRule" : Return New ClassificationRule(classificationManager, element)
                Case Else
                    Return Nothing
            End Select
        End Function

    End Class

    Public Class SelectionTypeRule
        Inherits Rule

        Public Sub New(ByVal classificationManager As ClassificationManager, ByVal element As XElement)
            MyBase.New(classificationManager, element)
        End Sub

        Public Overrides Function AppliesTo(ByVal selection As Global.SolbeLia.ObveVik.Mockup.ComponentPresenter) As Boolean
            Dim result As Boolean

            ' The empty namespace matches unqualified attributes on the rule element.
            Dim ns As XNamespace = ""
            Dim ignoreSelectionTypeAttributeName = ns.GetName("IgnoreSelectionType")
            Dim partSelectionTypeAttributeName = ns.GetName("Parts")
            Dim cutlistItemSelectionTypeAttributeName = ns.GetName("CutListItems")
            Dim assemblySelectionTypeAttributeName = ns.GetName("Assemblies")
            Dim drawingSelectionTypeAttributeName = ns.GetName("Drawings")

            ' IgnoreSelectionType set to "True" accepts every selection before any other attribute
            ' is read.
            If Element.AttributeValue(ignoreSelectionTypeAttributeName) = "True" Then Return True

            ' Each enabled type ORs in a match on the document type, and result starts False, so
            ' no enabled type means no match. Example: with Parts and Drawings set, a part
            ' document gives True and an assembly gives False.
            If Element.AttributeValue(partSelectionTypeAttributeName) = "True" Then
                result = result Or selection.Document.Type = Interfaces.Cad.DocumentType.Part
                If Element.AttributeValue(cutlistItemSelectionTypeAttributeName) = "True" Then
                End If
            End If
            If Element.AttributeValue(assemblySelectionTypeAttributeName) = "True" Then
                result = result Or selection.Document.Type = Interfaces.Cad.DocumentType.Assembly
            End If
            If Element.AttributeValue(drawingSelectionTypeAttributeName) = "True" Then
                result = result Or selection.Document.Type = Interfaces.Cad.DocumentType.Drawing
            End If

            Return result

        End Function


    End Class

    Public Class DirectoryNameRule
        Inherits Rule

        Public Sub New(ByVal classificationManager As ClassificationManager, ByVal element As XElement)
            MyBase.New(classificationManager, element)
        End Sub

        Public Overrides Function AppliesTo(selection As Mockup.ComponentPresenter) As Boolean
            Return False
        End Function

    End Class

    Public Class VariableRule
        Inherits Rule

        Public Sub New(ByVal classificationManager As ClassificationManager, ByVal element As XElement)
            MyBase.New(classificationManager, element)
        End Sub

        Public Overrides Function AppliesTo(selection As Mockup.ComponentPresenter) As Boolean
            Return False
        End Function

    End Class

    Public Class ClassificationRule
        Inherits Rule

        Public Sub New(ByVal classificationManager As ClassificationManager, ByVal element As XElement)
            MyBase.New(classificationManager, element)
        End Sub

        Public Overrides Function AppliesTo(selection As Mockup.ComponentPresenter) As Boolean
            Return False
        End Function


    End Class

End Namespace

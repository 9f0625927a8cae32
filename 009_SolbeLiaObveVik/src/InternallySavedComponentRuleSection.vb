' Rule that matches selections whose file path marks them as internally saved components, testing
' the file name and its directory name against fixed substrings. The rule is static and references
' no parameters.
Imports SolbeLia.ObveVik.ComparisonHelper
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

''' <summary>
''' Represents a <see cref="InternallySavedComponentRuleSection"/> and is used as a rule for assigning a <see cref="ProfileSection"/> with Classificaton.
''' </summary>
Public Class InternallySavedComponentRuleSection
    Inherits ClassificationRuleSectionBase

#Region "Constructor(s)"

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(parent As ClassificationSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(element As XElement)
        MyBase.New(element)
    End Sub

#End Region

#Region "Properties"

    Public Overrides ReadOnly Property IsStatic As Boolean = True

    Public Overrides ReadOnly Property ReferencedParameterPaths As IEnumerable(Of String)
        Get
            Return {}
        End Get
    End Property

#End Region

#Region "Methods"

    Protected Overrides Function CreateElement() As XElement
        Return <cw:InternallySavedComponentRule Id=<%= Guid.NewGuid.ToString %>/>
    End Function

    Public Overrides Function AppliesTo(selection As ISelection, logger As ILogger) As Boolean
        If selection Is Nothing Then
            Using New TraceCategory
                Trace.TraceWarning("Cannot evaluate rule. Selection is null.")
            End Using
            Return False
        Else
            Dim name = IO.Path.GetFileName(selection.FullPath)
            Dim folderName = IO.Path.GetDirectoryName(selection.FullPath)

            ' Both tests are ordinal and case-sensitive, and both must hold: the file name must
            ' contain a caret and the directory part must contain VC~~. And evaluates both sides
            ' even when the first is False. For example, a name with a caret in a folder without
            ' VC~~ gives False.
            Return name.Contains("^"c) And folderName.Contains("VC~~")
        End If
    End Function


#End Region

End Class

End Namespace

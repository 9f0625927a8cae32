' Rule that holds when the selection is a root document, read from the selection's own IsRoot
' flag; it is static and references no parameters.
Imports SolbeLia.ObveVik.ComparisonHelper
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

''' <summary>
''' Represents a <see cref="RootDocumentRuleSection"/> and is used as a rule for assigning a <see cref="ProfileSection"/> with Classificaton.
''' </summary>
Public Class RootDocumentRuleSection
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
        Return <cw:RootDocumentRule Id=<%= Guid.NewGuid.ToString %>/>
    End Function

    Public Overrides Function AppliesTo(selection As ISelection, logger As ILogger) As Boolean
        If selection Is Nothing Then
            ' Unlike the other rules, a null selection returns False without writing a trace
            ' warning.
            Return False
        Else
            ' A selection with no parent reports IsRoot directly, whatever kind of item it is.
            If selection.Parent Is Nothing Then
                Return selection.IsRoot
            ElseIf selection.IsPart Or selection.IsAssembly Or selection.IsDrawing Then
                Return selection.IsRoot
            Else
                Return False
            End If
        End If
    End Function

#End Region

    End Class

End Namespace

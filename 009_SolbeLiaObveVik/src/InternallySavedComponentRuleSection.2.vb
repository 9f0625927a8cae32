' Matches a selection when its path carries two fixed markers: a caret in the file name and the
' text VC~~ in the folder part. The rule reads no parameters and has no fields, so each AppliesTo
' result depends only on the path it is given.
Option Strict On
Option Explicit On
Option Infer Off

Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    Public Class InternallySavedComponentRuleSection
        Inherits ClassificationRuleSectionBase

#Region "Constructors"

        Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(ByVal parent As ClassificationSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New()
        End Sub

        Public Sub New(ByVal element As XElement)
            MyBase.New(element)
        End Sub

#End Region

        Public Overrides ReadOnly Property IsStatic As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property ReferencedParameterPaths As IEnumerable(Of String)
            Get
                Return {}
            End Get
        End Property

        ''' <summary>
        ''' Creates a new <see cref="XElement"/> to be added to the DOM
        ''' </summary>
        ''' <remarks>
        ''' Must be implemented in derived classes.
        ''' </remarks>
        Protected Overrides Function CreateElement() As XElement
            ' A new element carries only a fresh Guid Id, since the rule has no settings.
            Dim element As XElement = <cw:InternallySavedComponentRule Id=<%= Guid.NewGuid().ToString() %>/>
            Return element
        End Function

        Public Overrides Function AppliesTo(selection As ISelection, logger As Interfaces.Application.ILogger) As Boolean
            If selection Is Nothing Then
                Using New TraceCategory()
                    Trace.TraceWarning("Cannot evaluate rule. Selection is null.")
                End Using
                Return False
            End If

            ' The path is split into name and folder so each marker is looked for only in its own
            ' part; a caret that appears only in a folder name does not count.
            Dim name As String = IO.Path.GetFileName(selection.FullPath)
            Dim directory As String = IO.Path.GetDirectoryName(selection.FullPath)
            ' Both Contains calls are ordinal and case-sensitive, and And evaluates both sides
            ' before combining them.
            Return name.Contains("^") And directory.Contains("VC~~")
        End Function

    End Class

End Namespace

' Defines a classification rule that decides from the selection's file path alone whether a
' component is stored inside its parent document. Because nothing in the profile feeds into that
' decision, IsStatic is fixed at True and no parameter paths are referenced. AppliesTo rejects a
' null selection with a trace warning and otherwise tests the file name and directory name.
Imports System.IO
Imports SolbeLia.Library
Imports <xmlns:cw="http://www.schemas.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class InternallySavedComponentRuleSection
        Inherits ClassificationRuleSectionBase

#Region "Constructors"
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

#Region "Create XElement"
        Protected Overrides Function CreateElement() As XElement
            Return <cw:InternallySavedComponentRule Id=<%= Guid.NewGuid.ToString %>/>
        End Function
#End Region

#Region "AppliesTo"
        ''' <summary>
        ''' Checks whether the specified selection is a component saved inside its parent document.
        ''' </summary>
        ''' <param name="selection">The selection to check.</param>
        ''' <param name="logger">A logger.</param>
        ''' <returns>True, if the selected object matches this rule, false otherwise.</returns>
        Public Overrides Function AppliesTo(selection As Interfaces.Cad.ISelection, logger As Interfaces.Application.ILogger) As Boolean
            If selection Is Nothing Then
                Using New TraceCategory
                    Trace.TraceWarning("Cannot evaluate rule. Selection is null.")
                End Using
                Return False
            End If

            Dim fileName = Path.GetFileName(selection.FullPath)
            Dim directoryName = Path.GetDirectoryName(selection.FullPath)

            ' Both Contains checks are ordinal and case-sensitive, and And evaluates both sides.
            ' Example: a FullPath of C:\W\VC~~7\Bolt^1.prt gives file name Bolt^1.prt and
            ' directory C:\W\VC~~7, so the rule applies. A file named Bolt.prt in the same
            ' directory does not match.
            Return fileName.Contains("^") And directoryName.Contains("VC~~")
        End Function
#End Region

    End Class
End Namespace

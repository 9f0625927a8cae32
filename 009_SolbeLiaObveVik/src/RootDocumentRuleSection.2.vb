Imports <xmlns:cw="http://www.schemas.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    ''' <summary>
    ''' This rule matches only selections that are root documents. It reads nothing but the
    ''' selection itself, so it is static and uses no parameters.
    ''' </summary>
    Public Class RootDocumentRuleSection
        Inherits ClassificationRuleSectionBase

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

        ''' <summary>
        ''' Always returns true, because selections don't carry any information.
        ''' </summary>
        Public Overrides ReadOnly Property IsStatic As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Will always return an empty array, because selections don't carry any information.
        ''' </summary>
        Public Overrides ReadOnly Property ReferencedParameterPaths As IEnumerable(Of String)
            Get
                Return {}
            End Get
        End Property

#Region "Create XElement"
        ''' <summary>
        ''' Each new rule element gets a fresh GUID as its Id.
        ''' </summary>
        Protected Overrides Function CreateElement() As XElement
            Return <cw:RootDocumentRule Id=<%= Guid.NewGuid.ToString %>/>
        End Function
#End Region

#Region "AppliesTo"
        ''' <summary>
        ''' Checks whether the specified selection matches this rule..
        ''' </summary>
        ''' <param name="selection">The selection to check.</param>
        ''' <param name="logger">A logger to be passet to the rules classification.</param>
        ''' <returns>True, if the selected object matches this rule, false otherwise.</returns>
        Public Overrides Function AppliesTo(selection As Interfaces.Cad.ISelection, logger As Interfaces.Application.ILogger) As Boolean
            ' A missing selection never matches, and unlike the other rules, no warning is traced
            ' here.
            If selection Is Nothing Then Return False

            ' documents have no parent
            If selection.Parent Is Nothing Then Return selection.IsRoot

            ' sub-selections can be an assembly, part or drawing.
            ' they do not count as root.
            If selection.IsPart Or selection.IsAssembly Or selection.IsDrawing Then Return selection.IsRoot

            'anything else can't be root
            Return False
        End Function
#End Region

    End Class
End Namespace

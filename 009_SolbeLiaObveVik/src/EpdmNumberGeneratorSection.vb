' Describes a number generator that takes its numbers from a vault section. The section's XML
' keeps the serial number name as an attribute and references an EpdmVaultSection. CreateGenerator
' turns these settings, plus an optional number format, into a
' NumberGenerator.EpdmNumberGenerator.
Imports <xmlns="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class EpdmNumberGeneratorSection
        Inherits NumberGeneratorSectionBase

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        ''' <summary>
        ''' Caches the SerialNumberName attribute before the base class builds the children, so the
        ''' property reads the field instead of the element.
        ''' </summary>
        Public Overrides Sub CreateChildren()
            _serialNumberName = Me.Element.@SerialNumberName
            MyBase.CreateChildren()
        End Sub


        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return <EpdmNumberGenerator Id=<%= Guid.NewGuid.ToString %>></EpdmNumberGenerator>
        End Function

        <IsProfileSectionReference>
        <PropertyCategory("GeneralProperties")>
        Public Property Vault As EpdmVaultSection
            Get
                Return TypedProperty(Of EpdmVaultSection)("Vault").TypedValue
            End Get
            Set(value As EpdmVaultSection)
                TypedProperty(Of EpdmVaultSection)("Vault").TypedValue = value
            End Set
        End Property

        Private _serialNumberName As String

        Public Property SerialNumberName As String
            Get
                Return _serialNumberName
            End Get
            Set(value As String)
                ' Writes the attribute only when the value changes, which keeps the cached field
                ' and the XML in step.
                If _serialNumberName <> value Then
                    Me.Element.@SerialNumberName = value
                    _serialNumberName = value
                End If
            End Set
        End Property

        Public Overrides Function CreateGenerator() As NumberGenerator.NumberGeneratorBase
            ' Passes the vault section's XML element to the generator, not the section itself. A
            ' number format is attached only when one is configured.
            Dim gen = New NumberGenerator.EpdmNumberGenerator(Me.SerialNumberName, Me.Vault.Element)
            If Me.NumberFormat IsNot Nothing Then gen.NumberFormat = Me.NumberFormat.CreateFormatObject
            Return gen
        End Function


    End Class
End Namespace

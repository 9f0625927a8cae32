' Holds the digit count, prefix and suffix used to format generated numbers, each stored as a
' named property on the section's XML. CreateFormatObject copies them into a
' NumberGenerator.NumberFormat. The number generator sections call it when they build their
' generators.
Imports <xmlns="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    <SingleInstanceOnly>
    Public Class NumberFormatSection
        Inherits UserDefinedProfileSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New()
            MyBase.New()
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        ''' <summary>
        ''' Builds a new object from the current values on each call, so later edits here do not
        ''' reach generators that were already created.
        ''' </summary>
        Public Function CreateFormatObject() As NumberGenerator.NumberFormat
            Return New NumberGenerator.NumberFormat With {.NumberOfDigits = Me.Digits, .Prefix = Me.Prefix,
                .Suffix = Me.Suffix}
        End Function

        Protected Overrides Function CreateElement() As XElement
            ' A new element gets a fresh GUID Id and starts with an Increment attribute of 1.
            Dim en = <NumberFormat Id=<%= Guid.NewGuid.ToString %> Increment="1"></NumberFormat>
            Return en
        End Function

        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return False
            End Get
        End Property


        ''' <summary>
        ''' Each string passed to Property or TypedProperty names the stored value it reads. Digits
        ''' goes through TypedProperty so that it comes back as an Integer.
        ''' </summary>
        <IsEditableProperty>
        <PropertyCategory("GeneralProperties")>
        Public Property Name As String
            Get
                Return [Property]("Name").Value
            End Get
            Set(value As String)
                [Property]("Name").Value = value
            End Set
        End Property

        <IsEditableProperty()>
        <PropertyCategory("ValueFormat")>
        Public Property Digits As Integer
            Get
                Return TypedProperty(Of Integer)("Digits").TypedValue
            End Get
            Set(value As Integer)
                TypedProperty(Of Integer)("Digits").TypedValue = value
            End Set
        End Property

        <IsEditableProperty()>
        <PropertyCategory("ValueFormat")>
        Public Property Prefix As String
            Get
                Return [Property]("Prefix").Value
            End Get
            Set(value As String)
                [Property]("Prefix").Value = value
            End Set
        End Property

        <IsEditableProperty()>
        <PropertyCategory("ValueFormat")>
        Public Property Suffix As String
            Get
                Return [Property]("Suffix").Value
            End Get
            Set(value As String)
                [Property]("Suffix").Value = value
            End Set
        End Property

    End Class
End Namespace

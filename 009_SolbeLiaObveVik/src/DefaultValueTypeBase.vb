Imports System.Xml.Linq

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Base of DefaultValueType, GuidDefaultValue, NoneDefaultValue.
    ''' </summary>
    Public MustInherit Class DefaultValueType

        Private ReadOnly _section As DefaultValueBaseSection

        Public Sub New(section As DefaultValueBaseSection)
            _section = section
        End Sub

        Public Sub New(e As XElement, s As DefaultValueBaseSection)
            Me.New(s)
        End Sub

        Public ReadOnly Property Section As DefaultValueBaseSection
            Get
                Return _section
            End Get
        End Property

        Public Overridable ReadOnly Property IsAttachedToVariable As Boolean
            Get
                Return Nothing
            End Get
        End Property
        Public Overridable Function CreateElement() As XElement
            Return Nothing
        End Function
        Public Overridable Function GetDefaultValue(p As IDefaultValueProvider) As String
            Return Nothing
        End Function
        Public Overridable ReadOnly Property HasDefaultValue As Boolean
            Get
                Return Nothing
            End Get
        End Property
        Protected Overridable Function GetDisplayName() As String
            Return Nothing
        End Function
    End Class

End Namespace

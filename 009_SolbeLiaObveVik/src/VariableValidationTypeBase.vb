Imports System.Xml.Linq

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The rule of a variable validation, kept as the single child element of its
    ''' VariableValidationSection; the element's local name names the rule.
    ''' </summary>
    Public MustInherit Class VariableValidationType

        Private ReadOnly _element As XElement
        Private ReadOnly _parent As VariableValidationSection

        Protected Sub New(e As XElement, parent As VariableValidationSection)
            _element = e
            _parent = parent
        End Sub

        Protected Sub New(parent As VariableValidationSection)
            _parent = parent
            _element = CreateElement()
        End Sub

        ''' <summary>
        ''' The rule for the element, by its local name; Nothing for an unknown name.
        ''' </summary>
        Public Shared Function Parse(parent As VariableValidationSection, e As XElement) As VariableValidationType
            Select Case e.Name.LocalName
                Case "IsNotEmpty" : Return New IsNotEmpty(e, parent)
                Case "MinLength" : Return New MinLengthValidationType(e, parent)
                Case "MaxLength" : Return New MaxLengthValidationType(e, parent)
                Case "ExactString" : Return New ExactStringValidationType(e, parent)
                Case "IsMatch" : Return New IsMatchValidationType(e, parent)
                Case "StartsWith" : Return New StartsWithValidationType(e, parent)
                Case "EndsWith" : Return New EndsWithValidationType(e, parent)
                Case "IsRegexMatch" : Return New IsRegexMatchValidationType(e, parent)
                Case "ActivityValidition" : Return New ActivityValidationValidationType(e, parent)
                Case "IsInteger" : Return New IsIntegerValidationType(e, parent)
                Case "IsDecimal" : Return New IsDecimalValidationType(e, parent)
                Case "MinInteger" : Return New MinIntegerValidationType(e, parent)
                Case "MaxInteger" : Return New MaxIntegerValidationType(e, parent)
                Case "IsNumeric" : Return New IsNumericValidationType(e, parent)
                Case "IsValidFileName" : Return New IsValidFileNameValidationType(e, parent)
                Case "IsValidPath" : Return New IsValidPathValidationType(e, parent)
            End Select
            Return Nothing
        End Function

        Public ReadOnly Property Element As XElement
            Get
                Return _element
            End Get
        End Property

        Public ReadOnly Property Parent As VariableValidationSection
            Get
                Return _parent
            End Get
        End Property

        Public ReadOnly Property DisplayName As String
            Get
                Return ToString()
            End Get
        End Property

        Public Overridable Function IsValid(value As String) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' The rule is off while its validation section is suppressed.
        ''' </summary>
        Public ReadOnly Property IsEnabled As Boolean
            Get
                Return _parent Is Nothing OrElse Not _parent.IsSuppressed
            End Get
        End Property

        ''' <summary>
        ''' Whether the rule checks this value at all.
        ''' </summary>
        Public Overridable Function IsEnabledWithValue(value As String) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' The message shown for a value that fails the rule.
        ''' </summary>
        Public ReadOnly Property EffectiveInvalidMessage As String
            Get
                Dim message = InvalidMessage
                If String.IsNullOrEmpty(message) Then Return ToString()
                Return message
            End Get
        End Property

        Public Overridable Function ToXml() As XElement
            Return Element
        End Function

        Public Overridable ReadOnly Property InvalidMessage As String
            Get
                Return ToString()
            End Get
        End Property

        Protected Overridable Function CreateElement() As XElement
            Return Nothing
        End Function

    End Class

    ''' <summary>
    ''' A rule that an empty value passes when AllowEmptyValue is set; other values are checked by
    ''' InternalIsValid.
    ''' </summary>
    Public MustInherit Class AllowEmptyVariableValidationType
        Inherits VariableValidationType

        Protected Sub New(e As XElement, parent As VariableValidationSection)
            MyBase.New(e, parent)
        End Sub

        Protected Sub New(parent As VariableValidationSection)
            MyBase.New(parent)
        End Sub

        Public Property AllowEmptyValue As Boolean
            Get
                Dim result As Boolean
                Boolean.TryParse(Element.@AllowEmptyValue, result)
                Return result
            End Get
            Set(value As Boolean)
                Element.@AllowEmptyValue = value.ToString(Globalization.CultureInfo.InvariantCulture)
            End Set
        End Property

        Public Overrides Function IsValid(value As String) As Boolean
            If String.IsNullOrEmpty(value) AndAlso AllowEmptyValue Then Return True
            Return InternalIsValid(value)
        End Function

        ''' <summary>
        ''' An empty value is not checked where the rule allows it.
        ''' </summary>
        Public Overrides Function IsEnabledWithValue(value As String) As Boolean
            Return Not (String.IsNullOrEmpty(value) AndAlso AllowEmptyValue)
        End Function

        Protected MustOverride Function InternalIsValid(ByVal value As String) As Boolean

    End Class

End Namespace

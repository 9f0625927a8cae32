' Defines validation rules for variable values. Each rule keeps its settings as attributes such as
' Value, CaseSensitive or ActivityRef on its own XML element, and the properties read and write
' that element directly; the only other state is the cached regex. Eleven rules derive from
' AllowEmptyVariableValidationType and put their check in InternalIsValid, and each of them also
' builds an InvalidMessage from its current setting. IsNumericValidationType and
' ActivityValidationValidationType derive from VariableValidationType and override IsValid
' instead. Each rule returns a new empty element of its own tag from CreateElement, and integer
' settings read as 0 when their attribute is missing or is not an integer.
Imports System.Text.RegularExpressions

Namespace SolbeLia.ObveVik
    ''' <summary>
    ''' Represents a minimal length validation type for variables.
    ''' </summary>
    ''' <remarks>
    ''' This class is used to define the minimum length for a variable. 
    ''' It inherits from the <see cref="AllowEmptyVariableValidationType"/> class,
    ''' allowing for optional empty values.
    ''' </remarks>
    Public Class MinLengthValidationType
        Inherits AllowEmptyVariableValidationType

        ''' <summary>
        ''' In every rule, the Friend constructor wraps an element that already exists together with
        ''' its parent section, and the public constructor takes only the parent.
        ''' </summary>
        Friend Sub New(ByVal e As XElement, ByVal parent As VariableValidationSection)
            MyBase.New(e, parent)
        End Sub

        Public Sub New(ByVal parent As VariableValidationSection)
            MyBase.New(parent)
        End Sub

        Public Overrides Function ToString() As String
            Return $"Minimum length '{Me.Value}'"
        End Function

        Public Property Value As Integer
            Get
                ' TryParse sets v to 0 when it fails, so a missing or non-integer attribute such
                ' as "abc" reads as a minimum of 0, and then every non-null string passes.
                Dim v As Integer = 0
                Integer.TryParse(Element.@Value, v)
                Return v
            End Get
            Set(ByVal value As Integer)
                ' The integer is stored as its digit string, so the getter parses back the same
                ' number.
                Element.@Value = value
            End Set
        End Property

        Protected Overrides Function InternalIsValid(ByVal value As String) As Boolean
            ' Nothing is rejected even when the minimum is 0. Otherwise the check counts
            ' characters: a minimum of 3 accepts "abc" and rejects "ab".
            If value Is Nothing Then Return False
            Return value.Length >= Me.Value
        End Function

        Protected Overrides Function CreateElement() As XElement
            Return <var:MinLength xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"/>
        End Function

        Public Overrides ReadOnly Property InvalidMessage As String
            Get
                Return $"Value length must be larger or equal to {Me.Value}."
            End Get
        End Property
    End Class

    Public Class MaxLengthValidationType
        Inherits AllowEmptyVariableValidationType
        Friend Sub New(ByVal e As XElement, ByVal parent As VariableValidationSection)
            MyBase.New(e, parent)
        End Sub

        Public Sub New(ByVal parent As VariableValidationSection)
            MyBase.New(parent)
        End Sub

        Public Overrides Function ToString() As String
            Return $"Maximum length '{Me.Value}'"
        End Function

        Public Property Value As Integer
            Get
                ' A missing attribute reads as 0 here, so only the empty string passes the length
                ' check.
                Dim v As Integer = 0
                Integer.TryParse(Element.@Value, v)
                Return v
            End Get
            Set(ByVal value As Integer)
                Element.@Value = value
            End Set
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return <var:MaxLength xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"/>
        End Function

        Protected Overrides Function InternalIsValid(ByVal value As String) As Boolean
            ' Unlike the minimum rule, Nothing passes because it is treated as having no length. A
            ' maximum of 4 accepts "abcd" and rejects "abcde".
            If value Is Nothing Then Return True
            Return value.Length <= Me.Value
        End Function

        Public Overrides ReadOnly Property InvalidMessage As String
            Get
                Return $"Value length must be smaller or equal to {Me.Value}."
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Represents an exact string validation type for variables.
    ''' </summary>
    ''' <remarks>
    ''' This class is used to define the exact string value for a variable.
    ''' It inherits from the <see cref="AllowEmptyVariableValidationType"/> class,
    ''' allowing for optional empty values.
    ''' </remarks>
    Public Class ExactStringValidationType
        Inherits AllowEmptyVariableValidationType
        Friend Sub New(ByVal e As XElement, ByVal parent As VariableValidationSection)
            MyBase.New(e, parent)
        End Sub

        Public Sub New(ByVal parent As VariableValidationSection)
            MyBase.New(parent)
        End Sub

        Public Overrides Function ToString() As String
            Return $"Variable value should be ""{Me.Value}"""
        End Function

        Public Property CaseSensitive As Boolean
            Get
                ' Boolean.TryParse accepts "True" or "false" in any letter case; any other text,
                ' or a missing attribute, means case-insensitive.
                Dim v As Boolean = False
                Boolean.TryParse(Element.@CaseSensitive, v)
                Return v
            End Get
            Set(ByVal value As Boolean)
                ' The value is written with the invariant culture so that it stays "True" or
                ' "False", which the getter can parse.
                Element.@CaseSensitive = value.ToString(Globalization.CultureInfo.InvariantCulture)
            End Set
        End Property

        Public Property Value As String
            Get
                Return Element.@Value
            End Get
            Set(ByVal value As String)
                Element.@Value = value
            End Set
        End Property

        Protected Overrides Function InternalIsValid(ByVal value As String) As Boolean
            ' Nothing is compared as the empty string. A missing Value attribute reads as Nothing,
            ' and String.Equals never equates Nothing with an empty string, so such a rule rejects
            ' every input.
            If value Is Nothing Then value = String.Empty
            ' The default is invariant culture with letter case ignored, so a Value of "Abc"
            ' accepts "ABC". With CaseSensitive set, only "Abc" passes.
            Dim comparison As StringComparison = StringComparison.InvariantCultureIgnoreCase
            If Me.CaseSensitive Then
                comparison = StringComparison.InvariantCulture
            End If

            Return String.Equals(Me.Value, value, comparison)
        End Function

        Protected Overrides Function CreateElement() As XElement
            Return <var:ExactString xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"/>
        End Function

        Public Overrides ReadOnly Property InvalidMessage As String
            Get
                ' IIf evaluates both strings and returns Object, so the result is cast back to
                ' String.
                Dim message As String = CType(IIf(Me.CaseSensitive, "case-sensitive", "case-insensitive"), String)
                Return $"Allowed value: {Me.Value} ({message})."
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Represents a match validation type for variables.
    ''' </summary>
    ''' <remarks>
    ''' This class is used to define a pattern-based match validation for a variable.
    ''' It inherits from the <see cref="AllowEmptyVariableValidationType"/> class,
    ''' allowing for optional empty values.
    ''' </remarks>
    Public Class IsMatchValidationType
        Inherits AllowEmptyVariableValidationType
        Friend Sub New(ByVal e As XElement, ByVal parent As VariableValidationSection)
            MyBase.New(e, parent)
        End Sub

        Public Sub New(ByVal parent As VariableValidationSection)
            MyBase.New(parent)
        End Sub

        Public Overrides Function ToString() As String
            Return $"Variable value match ""{Me.Value}"""
        End Function

        Public Property Value As String
            Get
                Return Element.@Value
            End Get
            Set(ByVal value As String)
                Element.@Value = value
            End Set
        End Property

        Protected Overrides Function InternalIsValid(ByVal value As String) As Boolean
            If value Is Nothing Then value = String.Empty
            ' Uses the Visual Basic Like operator, not a regular expression. In the pattern, ?
            ' matches one character, * matches any run, # matches one digit and [a-z] matches one
            ' character from a set, and the whole value must match. The pattern "AB##" accepts
            ' "AB12" and rejects "AB1X" and "AB123". Whether letter case matters follows the
            ' Option Compare setting in effect for this file.
            Return value Like Me.Value
        End Function

        Protected Overrides Function CreateElement() As XElement
            Return <var:IsMatch xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"/>
        End Function

        Public Overrides ReadOnly Property InvalidMessage As String
            Get
                Return $"Value should match with {Me.Value}."
            End Get
        End Property
    End Class

    Public Class StartsWithValidationType
        Inherits AllowEmptyVariableValidationType
        Friend Sub New(ByVal e As XElement, ByVal parent As VariableValidationSection)
            MyBase.New(e, parent)
        End Sub

        Public Sub New(ByVal parent As VariableValidationSection)
            MyBase.New(parent)
        End Sub

        Public Overrides Function ToString() As String
            Return $"Variable value starts with ""{Me.Value}"""
        End Function

        Public Property Value As String
            Get
                Return Element.@Value
            End Get
            Set(ByVal value As String)
                Element.@Value = value
            End Set
        End Property

        Protected Overrides Function InternalIsValid(ByVal value As String) As Boolean
            ' StartsWith(String) compares case-sensitively using the current culture, so a Value
            ' of "AB" accepts "ABC" but not "abc". Nothing is rejected, and an empty Value accepts
            ' any non-null input. If the Value attribute is missing, StartsWith receives Nothing
            ' and throws ArgumentNullException.
            Return Not value Is Nothing AndAlso value.StartsWith(Me.Value)
        End Function

        Protected Overrides Function CreateElement() As XElement
            Return <var:StartsWith xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"/>
        End Function

        Public Overrides ReadOnly Property InvalidMessage As String
            Get
                Return $"Value should start with {Me.Value}."
            End Get
        End Property
    End Class

    Public Class EndsWithValidationType
        Inherits AllowEmptyVariableValidationType
        Friend Sub New(ByVal e As XElement, ByVal parent As VariableValidationSection)
            MyBase.New(e, parent)
        End Sub

        Public Sub New(ByVal parent As VariableValidationSection)
            MyBase.New(parent)
        End Sub

        Public Overrides Function ToString() As String
            Return $"Variable value ends with ""{Me.Value}"""
        End Function

        Public Property Value As String
            Get
                Return Element.@Value
            End Get
            Set(ByVal value As String)
                Element.@Value = value
            End Set
        End Property

        Protected Overrides Function InternalIsValid(ByVal value As String) As Boolean
            ' Works like the starts-with rule, at the other end of the string: a Value of "mm"
            ' accepts "12mm" and rejects "12MM" and Nothing.
            Return Not value Is Nothing AndAlso value.EndsWith(Me.Value)
        End Function

        Protected Overrides Function CreateElement() As XElement
            Return <var:EndsWith xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"/>
        End Function

        Public Overrides ReadOnly Property InvalidMessage As String
            Get
                Return $"Value should end with {Me.Value}."
            End Get
        End Property
    End Class

    Public Class IsRegexMatchValidationType
        Inherits AllowEmptyVariableValidationType
        ''' <summary>
        ''' Holds the regex compiled from Value. It is Nothing after construction and after every
        ''' assignment through the Value property, and InternalIsValid fills it.
        ''' </summary>
        Private _regex As Regex

        Friend Sub New(ByVal e As XElement, ByVal parent As VariableValidationSection)
            MyBase.New(e, parent)
        End Sub

        Public Sub New(ByVal parent As VariableValidationSection)
            MyBase.New(parent)
        End Sub

        Public Overrides Function ToString() As String
            Return $"Variable value match ""{Me.Value}"""
        End Function

        Public Property Value As String
            Get
                Return Element.@Value
            End Get
            Set(ByVal value As String)
                Element.@Value = value
                ' Clearing the cache makes the next check compile the new pattern. Changing the
                ' attribute on Element directly does not clear it, so the pattern compiled earlier
                ' would still be used.
                _regex = Nothing
            End Set
        End Property

        Protected Overrides Function InternalIsValid(ByVal value As String) As Boolean
            ' Nothing is tested as the empty string, which patterns such as "^$" or ".*" accept.
            If value Is Nothing Then value = String.Empty
            ' An invalid pattern makes the Regex constructor throw ArgumentException before _regex
            ' is assigned, so each later check compiles again and throws again until Value is
            ' changed.
            If _regex Is Nothing Then
                ' The pattern is compiled on the first check after Value is set and serves later
                ' checks until Value changes. Match succeeds on a hit anywhere in the input unless the
                ' pattern has its own anchors. For example, "\d+" accepts "ab12", while "^\d+$"
                ' requires the whole value to be digits.
                _regex = New Regex(Me.Value, RegexOptions.Compiled)
            End If

            Return _regex.Match(value).Success
        End Function

        Protected Overrides Function CreateElement() As XElement
            Return <var:IsRegexMatch xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"/>
        End Function

        Public Overrides ReadOnly Property InvalidMessage As String
            Get
                Return $"Value should match with {Me.Value}."
            End Get
        End Property
    End Class

    Public Class ActivityValidationValidationType
        Inherits VariableValidationType

        Friend Sub New(ByVal e As XElement, ByVal parent As VariableValidationSection)
            MyBase.New(e, parent)
        End Sub

        Public Sub New(ByVal parent As VariableValidationSection)
            MyBase.New(parent)
        End Sub

        Public Overrides Function ToString() As String
            Return "Variable value is validated using activity."
        End Function

        ''' <summary>
        ''' ActivityRef is kept only as the text of the element's ActivityRef attribute; the
        ''' IsActivityReference attribute tags the property with "Validation".
        ''' </summary>
        <IsActivityReference("Validation")>
        Public Property ActivityRef As String
            Get
                Return Element.@ActivityRef
            End Get
            Set(value As String)
                Element.@ActivityRef = value
            End Set
        End Property

        Public Overrides Function IsValid(value As String) As Boolean
            ' Every value is accepted here, and this class makes no check of its own.
            Return True
        End Function

        Protected Overrides Function CreateElement() As XElement
            Return <var:ActivityValidition xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"/>
        End Function
    End Class

    ''' <summary>
    ''' Represents an integer validation type for variables.
    ''' </summary>
    ''' <remarks>
    ''' This class is used to define an integer validation for a variable.
    ''' It inherits from the <see cref="AllowEmptyVariableValidationType"/> class,
    ''' allowing for optional empty values.
    ''' </remarks>
    Public Class IsIntegerValidationType
        Inherits AllowEmptyVariableValidationType
        Friend Sub New(ByVal e As XElement, ByVal parent As VariableValidationSection)
            MyBase.New(e, parent)
        End Sub

        Public Sub New(ByVal parent As VariableValidationSection)
            MyBase.New(parent)
        End Sub

        Public Overrides Function ToString() As String
            Return "Variable value should be an integer."
        End Function

        Protected Overrides Function InternalIsValid(ByVal value As String) As Boolean
            If value Is Nothing Then Return False
            Dim v As Integer
            ' Integer.TryParse uses the current culture and integer number style: surrounding
            ' spaces and a sign are allowed, so " -7 " passes. "7.0", "1,000" and "2147483648",
            ' which is above Integer.MaxValue, all fail.
            Return Integer.TryParse(value, v)
        End Function

        Protected Overrides Function CreateElement() As XElement
            Return <var:IsInteger xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"/>
        End Function

        Public Overrides ReadOnly Property InvalidMessage As String
            Get
                Return "Value must be an integer."
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Represents a decimal validation type for variables.
    ''' </summary>
    ''' <remarks>
    ''' This class is used to define a decimal validation for a variable.
    ''' It inherits from the <see cref="AllowEmptyVariableValidationType"/> class,
    ''' allowing for optional empty values.
    ''' </remarks>
    Public Class IsDecimalValidationType
        Inherits AllowEmptyVariableValidationType

        Friend Sub New(ByVal e As XElement, ByVal parent As VariableValidationSection)
            MyBase.New(e, parent)
        End Sub

        Public Sub New(ByVal parent As VariableValidationSection)
            MyBase.New(parent)
        End Sub

        Public Overrides Function ToString() As String
            Return "Variable value should be a decimal number."
        End Function

        Protected Overrides Function InternalIsValid(ByVal value As String) As Boolean
            If value Is Nothing Then Return False
            Dim v As Double
            ' Double.TryParse uses the current culture and accepts a decimal point, an exponent
            ' and thousands separators, so "1.5", "1e3" and "-2" pass. Whether "1,5" passes
            ' depends on the culture's decimal separator, and the empty string fails.
            Return Double.TryParse(value, v)
        End Function

        Protected Overrides Function CreateElement() As XElement
            Return <var:IsDecimal xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"/>
        End Function

        Public Overrides ReadOnly Property InvalidMessage As String
            Get
                Return "Value must be a floating-point number."
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Represents a minimum integer validation type for variables.
    ''' </summary>
    ''' <remarks>
    ''' This class is used to define a minimum integer validation for a variable.
    ''' It inherits from the <see cref="AllowEmptyVariableValidationType"/> class,
    ''' allowing for optional empty values.
    ''' </remarks>
    Public Class MinIntegerValidationType
        Inherits AllowEmptyVariableValidationType
        Friend Sub New(ByVal e As XElement, ByVal parent As VariableValidationSection)
            MyBase.New(e, parent)
        End Sub

        Public Sub New(ByVal parent As VariableValidationSection)
            MyBase.New(parent)
        End Sub

        Public Overrides Function ToString() As String
            Return $"Variable value should be an integer greater than '{Me.Value}'"
        End Function

        Public Property Value As Integer
            Get
                ' A missing or unparsable attribute reads as 0, which makes the bound "at least
                ' 0".
                Dim v As Integer = 0
                Integer.TryParse(Element.@Value, v)
                Return v
            End Get
            Set(ByVal value As Integer)
                Element.@Value = value
            End Set
        End Property

        Protected Overrides Function InternalIsValid(ByVal value As String) As Boolean
            If value Is Nothing Then Return False
            Dim v As Integer
            ' The value must parse as an Integer before the bound is compared, and the bound is
            ' inclusive. With a Value of 5, "5" and "12" pass, while "4" and "five" fail, and so
            ' does "9999999999" because it overflows Integer.
            If Not Integer.TryParse(value, v) Then Return False
            Return v >= Me.Value
        End Function

        Protected Overrides Function CreateElement() As XElement
            Return <var:MinInteger xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"/>
        End Function

        Public Overrides ReadOnly Property InvalidMessage As String
            Get
                Return $"Value must be an integer larger or equal to {Me.Value}."
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Represents a maximum integer validation type for variables.
    ''' </summary>
    ''' <remarks>
    ''' This class is used to define a maximum integer validation for a variable.
    ''' It inherits from the <see cref="AllowEmptyVariableValidationType"/> class,
    ''' allowing for optional empty values.
    ''' </remarks>
    Public Class MaxIntegerValidationType
        Inherits AllowEmptyVariableValidationType
        Friend Sub New(ByVal e As XElement, ByVal parent As VariableValidationSection)
            MyBase.New(e, parent)
        End Sub

        Public Sub New(ByVal parent As VariableValidationSection)
            MyBase.New(parent)
        End Sub

        Public Overrides Function ToString() As String
            Return $"Variable value should be an integer less than '{Me.Value}'"
        End Function

        Public Property Value As Integer
            Get
                Dim v As Integer = 0
                Integer.TryParse(Element.@Value, v)
                Return v
            End Get
            Set(ByVal value As Integer)
                Element.@Value = value
            End Set
        End Property

        Protected Overrides Function InternalIsValid(ByVal value As String) As Boolean
            If value Is Nothing Then Return False
            Dim v As Integer
            If Not Integer.TryParse(value, v) Then Return False
            ' The upper bound is inclusive. With a Value of 10, "10" and "-3" pass and "11" fails.
            ' A missing Value reads as 0, so only integers up to 0 pass.
            Return v <= Me.Value
        End Function

        Protected Overrides Function CreateElement() As XElement
            Return <var:MaxInteger xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"/>
        End Function

        Public Overrides ReadOnly Property InvalidMessage As String
            Get
                Return $"Value must be an integer smaller or equal to {Me.Value}."
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Represents a numeric validation type for variables.
    ''' </summary>
    ''' <remarks>
    ''' This class is used to define that a variable must be a numeric value (integer or decimal).
    ''' It inherits from the <see cref="VariableValidationType"/> class.
    ''' </remarks>
    Public Class IsNumericValidationType
        Inherits VariableValidationType

        Friend Sub New(ByVal e As XElement, ByVal parent As VariableValidationSection)
            MyBase.New(e, parent)
        End Sub

        Public Sub New(ByVal parent As VariableValidationSection)
            MyBase.New(parent)
        End Sub

        Public Overrides Function ToString() As String
            Return "Variable value should be numeric."
        End Function

        ''' <summary>
        ''' This rule decides every input itself. Nothing fails, the empty string fails because
        ''' Double.TryParse rejects it, and " 3 " and "2.5" pass under a culture that uses a point
        ''' as its decimal separator.
        ''' </summary>
        Public Overrides Function IsValid(ByVal value As String) As Boolean
            If value Is Nothing Then Return False
            Dim d As Double
            ' Double is tried first and also accepts integer-form strings far beyond the Integer
            ' range, so "3000000000" passes at this step.
            If Double.TryParse(value, d) Then Return True
            Dim i As Integer
            Return Integer.TryParse(value, i)
        End Function

        Protected Overrides Function CreateElement() As XElement
            Return <var:IsNumeric xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"/>
        End Function
    End Class
End Namespace

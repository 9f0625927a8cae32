' Holds one command-line switch: its abbreviation, name, description, example, declared type and
' mandatory flag, plus the raw string value assigned during parsing. Setting Value calls the
' overridable OnValueChanged hook, which subclasses use to derive TypedValue from the string.
' ValueAs converts the raw string, not TypedValue, to a requested type when asked. It uses a
' TypeConverter declared on the target type, or Convert.ChangeType otherwise.
Imports System.ComponentModel

Namespace Better

  Public MustInherit Class Command
    Private _typedValue As Object

    Private _name As String

    Private _abbreviation As String

    Private _description As String

    Private _example As String

    Private _value As String

    Private _mandatory As Boolean

    Private ReadOnly _type As System.Type

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Subclasses fill this in OnValueChanged. The base class never assigns it itself.
    ''' </summary>
    Public Property TypedValue As Object
      Get
        Return _typedValue
      End Get
      Set(ByVal value As Object)
        _typedValue = value
      End Set
    End Property

    ''' <summary>
    ''' Copies the descriptive fields of an existing command, then assigns the value through the
    ''' property, so the derived OnValueChanged runs during construction. Mandatory and TypedValue
    ''' are not copied, so the copy starts with Mandatory False.
    ''' </summary>
    Public Sub New(ByVal command As Command, ByVal value As String)
      _name = command.Name
      _abbreviation = command._abbreviation
      _description = command._description
      _type = command._type
      _example = command._example
      Me.Value = value
    End Sub

    Public Sub New(ByVal abbreviation As String)
      _abbreviation = abbreviation
    End Sub

    Public Sub New(ByVal abbreviation As String, ByVal name As String)
      _abbreviation = abbreviation
      _name = name
    End Sub

    Public Sub New(ByVal abbreviation As String, ByVal name As String, ByVal description As String)
      _abbreviation = abbreviation
      _name = name
      _description = description
    End Sub

    Public Sub New(ByVal abbreviation As String, ByVal name As String, ByVal type As System.Type, ByVal description As String, ByVal example As String)
      _abbreviation = abbreviation
      _name = name
      _description = description
      _example = example
      _type = type
    End Sub

    Public Property Name As String
      Get
        Return _name
      End Get
      Set(ByVal value As String)
        _name = value
      End Set
    End Property

    Public Property Abbreviation As String
      Get
        Return _abbreviation
      End Get
      Set(ByVal value As String)
        _abbreviation = value
      End Set
    End Property

    Public Property Description As String
      Get
        Return _description
      End Get
      Set(ByVal value As String)
        _description = value
      End Set
    End Property

    Public Property Example As String
      Get
        Return _example
      End Get
      Set(ByVal value As String)
        _example = value
      End Set
    End Property

    ''' <summary>
    ''' Only code in this assembly can assign a value. Every assignment, including an empty string,
    ''' fires OnValueChanged.
    ''' </summary>
    Public Property Value As String
      Get
        Return _value
      End Get
      Friend Set(ByVal value As String)
        _value = value
        OnValueChanged()
      End Set
    End Property

    Protected Overridable Sub OnValueChanged()
    End Sub

    Public Property Mandatory As Boolean
      Get
        Return _mandatory
      End Get
      Set(ByVal value As Boolean)
        _mandatory = value
      End Set
    End Property

    ''' <summary>
    ''' CType turns a Nothing result into T's default when T is a value type.
    ''' </summary>
    Public Function ValueAs(Of T)() As T
      Return CType(ValueAs(GetType(T)), T)
    End Function

    ''' <summary>
    ''' An empty or Nothing value gives the type's default (0 for Integer, False for Boolean), or
    ''' Nothing for reference types. Otherwise a TypeConverterAttribute declared directly on t takes
    ''' precedence, and the result is Nothing if its converter type name cannot be resolved. Without
    ''' the attribute, Convert.ChangeType parses with the current culture, so "42" becomes 42 for
    ''' Integer, and it throws when the text does not fit the type.
    ''' </summary>
    Public Function ValueAs(ByVal t As System.Type) As Object
      Dim result As Object = Nothing
      If String.IsNullOrEmpty(_value) Then
        If t.IsValueType Then
          result = Activator.CreateInstance(t)
        Else
          Return Nothing
        End If
      Else
        Dim attributes = t.GetCustomAttributes(GetType(TypeConverterAttribute), False)
        If attributes.Count > 0 Then
          Dim converterType = System.Type.GetType(DirectCast(attributes.First, TypeConverterAttribute).ConverterTypeName)
          If converterType IsNot Nothing Then
            result = DirectCast(Activator.CreateInstance(converterType), TypeConverter).ConvertFromString(_value)
          End If
        Else
          result = Convert.ChangeType(_value, t)
        End If
      End If
      Return result
    End Function

    ''' <summary>
    ''' Set only by the five-argument constructor, or copied by the copy constructor. The other
    ''' constructors leave it Nothing.
    ''' </summary>
    Public ReadOnly Property Type As System.Type
      Get
        Return _type
      End Get
    End Property
  End Class

End Namespace

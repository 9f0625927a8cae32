' Presenters that let a view edit one field of a basket, each keeping the field's value as a
' string array. The abstract base stores the field, a display name and the array. Setting Value
' raises a change notice and then copies the array into the parent basket's field with the same
' Sovelia name. Typed subclasses work on the first array element and convert it to and from dates,
' booleans, numbers, query list keys, user logins or a Base64 image. Most typed setters write back
' through Value, which keeps the basket in step.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application
Imports SolbeLia.SoveliaConnector
'''<summary>
'''Represents a Presenter for editing a Field of an Item or Change.
'''</summary>
Public MustInherit Class SoveliaFieldPresenter
  Inherits UserInterfaceElementPresenter


  ''' <summary>
  ''' Sovelia field definition; UpdateBasket finds the basket field by its Name, not by the display
  ''' name.
  ''' </summary>
  Private _field As SoveliaField


  ''' <summary>
  ''' Display name; falls back to the field's own Name when none is given.
  ''' </summary>
  Private _name As String


  ''' <summary>
  ''' Raw value array; the single-value subclasses read and write only its first element.
  ''' </summary>
  Private _value As String()

  '''<summary>
  '''Creates a new instance of a presenter for editing a field.
  '''</summary>
  Protected Sub New(parent As UserInterfaceElementPresenter, field As SoveliaField, name As String, value As String())
    MyBase.New(parent)
    _field = field
    _value = value
    _name = name
    ' A null or empty name is replaced by field.Name. The constructor does not call UpdateBasket,
    ' so the initial value is not written to the basket.
    If String.IsNullOrEmpty(_name) Then
      _name = field.Name
    End If
  End Sub

  '''<summary>
  '''Gets the Field to be edited.
  '''</summary>
  Public ReadOnly Property Field As SoveliaField
    Get
      Return _field
    End Get
  End Property

  '''<summary>
  '''Gets the Name of the Field to be edited.
  '''</summary>
  Public ReadOnly Property Name As String
    Get
      Return _name
    End Get
  End Property

  '''<summary>
  '''Gets or sets the Value of the Field to be edited.
  '''</summary>
  Public Property Value As String()
    Get
      Return _value
    End Get
    Set(value As String())
      _value = value
      ' Bindings are notified first, then the array is copied to the basket, so every subclass
      ' that assigns Value gets both steps.
      OnPropertyChanged("Value")
      UpdateBasket()
    End Set
  End Property

  '''<summary>
  '''Updates the corresponding field within the parent basket.
  '''</summary>
  Protected Overridable Sub UpdateBasket()

    ' Parent must be a SoveliaBasketPresenter or DirectCast throws; every concrete subclass
    ' constructor takes one. The match uses the field's Name, so a custom display name has no
    ' effect, and the first match wins if names repeat.
    Dim FieldInBasket As SoveliaObjectField =
      DirectCast(Parent, SoveliaBasketPresenter).Basket.Fields.FirstOrDefault(Function(f) f.Name = _field.Name)
    ' If the basket has no field with that name, the basket stays unchanged and no error is
    ' raised.
    If FieldInBasket IsNot Nothing Then
      FieldInBasket.Value = _value
    End If

  End Sub

End Class

''' <summary>
''' Single-value view over the base array: reads give the first element and writes wrap the string
''' in a one-element array. A null array and an empty array both read as Nothing.
''' </summary>
Public Class SoveliaStringFieldPresenter
  Inherits SoveliaFieldPresenter

  Public Sub New(parent As SoveliaBasketPresenter, field As SoveliaField, name As String, value As String())
    MyBase.New(parent, field, name, value)

  End Sub

  Public Shadows Property Value As String
    Get
      If MyBase.Value Is Nothing Then Return Nothing
      Return MyBase.Value.FirstOrDefault
    End Get
    Set(value As String)
      ' Writing Nothing stores a one-element array holding Nothing, not a null array.
      MyBase.Value = {value}
    End Set
  End Property

End Class


''' <summary>
''' Passes the whole string array through unchanged, with no single-value view.
''' </summary>
Public Class SoveliaTextAreaFieldPresenter
  Inherits SoveliaFieldPresenter

  Public Sub New(parent As SoveliaBasketPresenter, field As SoveliaField, name As String, value As String())
    MyBase.New(parent, field, name, value)
  End Sub

End Class

Public Class SoveliaListFieldPresenter
  Inherits SoveliaStringFieldPresenter

  Private _values As String()

  Private _SelectedItem As String

  Public Sub New(parent As SoveliaBasketPresenter, field As SoveliaField, name As String, values As String(), value As String())
    MyBase.New(parent, field, name, value)
    _values = values
    ' The initial selection is the current stored value, whether or not it appears in values.
    ' SelectedItem only holds the choice and does not write Value.
    SelectedItem = Me.Value
  End Sub

  Public ReadOnly Property Values As String()
    Get
      Return Me._values
    End Get
  End Property

  Public Overloads Property SelectedItem As String
    Get
      Return Me._SelectedItem
    End Get
    Set(value As String)
      Me._SelectedItem = value
    End Set
  End Property

End Class

Public Class SoveliaDateFieldPresenter
  Inherits SoveliaStringFieldPresenter

  Public Sub New(parent As SoveliaBasketPresenter, field As SoveliaField, name As String, value As String())
    MyBase.New(parent, field, name, value)

  End Sub

  Public Property DateValue As Date?
    Get
      Try
        ' Exact invariant parsing accepts only four-digit year, two-digit month and two-digit day
        ' joined by hyphens. A time part or other separators throw FormatException, and a null
        ' Value throws ArgumentNullException; both are reported as Nothing.
        Return Date.ParseExact(Me.Value, "yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)
      Catch e As FormatException
        Return Nothing
      Catch e As ArgumentNullException
        Return Nothing
      End Try
    End Get
    Set(value As Date?)
      If value.HasValue Then
        Me.Value = value.Value.ToString("yyyy-MM-dd")
      Else
        ' Clearing stores an empty string, which the getter reads back as Nothing through
        ' FormatException.
        Me.Value = ""
      End If
    End Set
  End Property

End Class

Public Class SoveliaBooleanFieldPresenter
  Inherits SoveliaStringFieldPresenter

  Public Sub New(parent As SoveliaBasketPresenter, field As SoveliaField, name As String, value As String())
    MyBase.New(parent, field, name, value)

  End Sub

  Public Shadows Property BooleanValue As Boolean
    Get
      Dim ret As Boolean = False
      ' TryParse accepts true and false in any case, with surrounding white space. Null, empty or
      ' other text reads as False, so an unset field looks the same as a false one.
      Boolean.TryParse(MyBase.Value, ret)
      Return ret
    End Get
    Set(value As Boolean)
      ' ToString gives "True" or "False", which is lowered to "true" or "false" before storing.
      MyBase.Value = value.ToString(System.Globalization.CultureInfo.InvariantCulture).ToLower
    End Set
  End Property

End Class

Public Class SoveliaLongTextAreaFieldPresenter
  Inherits SoveliaFieldPresenter

  Public Sub New(parent As SoveliaBasketPresenter, field As SoveliaField, name As String, value As String())
    MyBase.New(parent, field, name, value)
  End Sub

End Class

Public Class SoveliaIntegerFieldPresenter
  Inherits SoveliaStringFieldPresenter

  Public Sub New(parent As SoveliaBasketPresenter, field As SoveliaField, name As String, value As String())
    MyBase.New(parent, field, name, value)

  End Sub

  Public Property IntegerValue As Integer?
    Get
      Dim ret As Integer = 0
      ' Parses with the current culture: "42" gives 42, while "", null, "4.2" or a number beyond
      ' Integer range give Nothing.
      If Integer.TryParse(Me.Value, ret) Then
        Return ret
      Else
        Return Nothing
      End If
    End Get
    Set(value As Integer?)
      If value.HasValue Then
        ' Writes invariant digits, so -7 is stored as "-7"; Nothing stores an empty string.
        Me.Value = value.Value.ToString(System.Globalization.CultureInfo.InvariantCulture)
      Else
        Me.Value = ""
      End If
    End Set
  End Property

End Class

Public Class SoveliaQueryListFieldPresenter
  Inherits SoveliaStringFieldPresenter

  Private _values As IEnumerable(Of QueryListRow)

  Private _selectedItem As QueryListRow

  Public Sub New(parent As SoveliaBasketPresenter, field As SoveliaField, name As String, value As String())
    MyBase.New(parent, field, name, value)

    ' Rows are listed by display Value. OrderBy is deferred, so each enumeration of Values sorts
    ' field.Values.Rows again.
    _values = field.Values.Rows.OrderBy(Function(r) r.Value)
    Dim FieldValue As String = Me.Value

    If Not String.IsNullOrEmpty(FieldValue) Then
      ' The stored string is looked up in the dictionary from field.Values.ToDict. With no entry,
      ' nothing is selected and the stored string stays as it was.
      Dim v2kDict = field.Values.ToDict
      If v2kDict.ContainsKey(FieldValue) Then
        ' Assigning through the property runs its setter, so construction rewrites Value to the
        ' found row's Key and updates the basket.
        Me.SelectedItem = v2kDict(FieldValue)
      End If
    End If

  End Sub

  Public ReadOnly Property Values As IEnumerable(Of QueryListRow)
    Get
      Return Me._values
    End Get
  End Property

  Public Overloads Property SelectedItem As QueryListRow
    Get
      Return Me._selectedItem
    End Get
    Set(value As QueryListRow)
      Me._selectedItem = value
      ' The row's Key is what gets stored, not its display Value. Clearing stores an empty string.
      If value Is Nothing Then
        Me.Value = ""
      Else
        Me.Value = value.Key
      End If
      Me.UpdateBasket()
    End Set
  End Property

End Class

Public Class SoveliaDecimalFieldPresenter
  Inherits SoveliaStringFieldPresenter

  Public Sub New(parent As SoveliaBasketPresenter, field As SoveliaField, name As String, value As String())
    MyBase.New(parent, field, name, value)
  End Sub

  Public Property DecimalValue As Decimal?
    Get
      Dim ret As Decimal
      ret = 0
      ' Number style with invariant culture allows a sign, white space, comma group separators and
      ' a dot decimal point, but no exponent. "1,234.5" gives 1234.5, while "1e3" gives Nothing.
      If Decimal.TryParse(Me.Value, System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, ret) Then
        Return ret
      Else
        Return Nothing
      End If
    End Get
    Set(value As Decimal?)
      If value.HasValue Then
        ' Invariant output has no group separators, so 1234.5 is stored as "1234.5".
        Me.Value = value.Value.ToString(System.Globalization.CultureInfo.InvariantCulture)
      Else
        Me.Value = ""
      End If
    End Set
  End Property

  ''' <summary>
  ''' Second typed view over the same stored text, so DecimalValue and DoubleValue each see the
  ''' other's writes.
  ''' </summary>
  Public Property DoubleValue As Double?
    Get
      Dim ret As Double = 0
      ' Float plus AllowThousands also accepts an exponent, so "1e3" gives 1000 here while
      ' DecimalValue reads it as Nothing.
      If Double.TryParse(Me.Value, System.Globalization.NumberStyles.Float Or System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.InvariantCulture, ret) Then
        Return ret
      Else
        Return Nothing
      End If
    End Get
    Set(value As Double?)
      If value.HasValue Then
        Me.Value = value.Value.ToString(System.Globalization.CultureInfo.InvariantCulture)
      Else
        Me.Value = ""
      End If
    End Set
  End Property

End Class

Public Class SoveliaUserFieldPresenter
  Inherits SoveliaStringFieldPresenter

  Private _users As IDictionary(Of String, SoveliaUser)

  Private _selectedUser As SoveliaUser

  Public Sub New(parent As SoveliaBasketPresenter, field As SoveliaField, name As String, users As IDictionary(Of String, SoveliaUser), Value As String())
    MyBase.New(parent, field, name, Value)

    _users = users
    Dim FieldValue As String = Me.Value

    ' An empty value, or one not found among the keys, leaves no user selected. The field is set
    ' directly rather than through the setter, so construction does not touch the basket.
    If Not String.IsNullOrEmpty(FieldValue) Then
      If _users.ContainsKey(FieldValue) Then
        _selectedUser = _users(FieldValue)
      End If
    End If

  End Sub

  Public ReadOnly Property Users As IEnumerable(Of SoveliaUser)
    Get
      ' Sorted by FullName again each time the result is enumerated, because OrderBy is deferred.
      Return Me._users.Values.OrderBy(Function(u) u.FullName)
    End Get
  End Property

  Public Overloads Property SelectedUser As SoveliaUser
    Get
      Return Me._selectedUser
    End Get
    Set(value As SoveliaUser)
      Me._selectedUser = value
      If _selectedUser Is Nothing Then
        Me.Value = ""
      Else
        ' The Login is stored, and the constructor looks the stored string up as a key, so
        ' reselection works only when users is keyed by login.
        Me.Value = _selectedUser.Login
      End If

      Me.UpdateBasket()

    End Set
  End Property

End Class

Public Class SoveliaTreeFieldPresenter
  Inherits SoveliaFieldPresenter

  Public Sub New(parent As SoveliaBasketPresenter, field As SoveliaField, name As String, value As String())
    MyBase.New(parent, field, name, value)

  End Sub

End Class

Public Class SoveliaBinaryFieldPresenter
  Inherits SoveliaStringFieldPresenter

  Public Sub New(parent As SoveliaBasketPresenter, field As SoveliaField, name As String, value As String())
    MyBase.New(parent, field, name, value)
  End Sub

  ''' <summary>
  ''' Decodes a new bitmap on every read. A null value gives Nothing, while text that is not valid
  ''' Base64 makes Convert.FromBase64String throw out of the getter.
  ''' </summary>
  Public ReadOnly Property ImageSource As System.Windows.Media.ImageSource
    Get
      Dim ret As System.Windows.Media.ImageSource = Nothing

      If MyBase.Value IsNot Nothing Then

        Dim binaryData() As Byte = Convert.FromBase64String(MyBase.Value)
        Using stream As New System.IO.MemoryStream(binaryData)

          Dim bitmapImage = New System.Windows.Media.Imaging.BitmapImage()
          bitmapImage.BeginInit()
          ' Keeps the encoded image's pixel format instead of letting the decoder convert it.
          bitmapImage.CreateOptions = System.Windows.Media.Imaging.BitmapCreateOptions.PreservePixelFormat
          ' OnLoad reads the whole stream during EndInit; this is needed because the Using block
          ' disposes the stream right afterwards.
          bitmapImage.CacheOption = System.Windows.Media.Imaging.BitmapCacheOption.OnLoad
          bitmapImage.UriSource = Nothing
          bitmapImage.StreamSource = stream
          bitmapImage.EndInit()
          ret = bitmapImage
          ' Freezing makes the bitmap read-only, so it can be shared across threads.
          bitmapImage.Freeze()

        End Using

      End If
      Return ret

    End Get
  End Property

End Class

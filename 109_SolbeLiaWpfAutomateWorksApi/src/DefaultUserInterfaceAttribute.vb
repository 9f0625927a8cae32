''' <summary>
''' Assembly-level attribute, allowed once, that names the default user interface either directly or
''' through a type.
''' </summary>
<AttributeUsage(AttributeTargets.Assembly, AllowMultiple:=False)>
Public Class DefaultUserInterfaceAttribute
	Inherits Attribute

	Private _defaultUserInterfaceName As String
	Private _defaultUserInterfaceType As Type
	Sub New(userInterfaceName As String)
		_defaultUserInterfaceName = userInterfaceName
	End Sub
	Sub New(userInterfaceType As Type)
		_defaultUserInterfaceType = userInterfaceType
	End Sub
	''' <summary>
	''' A non-empty name wins. Otherwise the type's UserInterfaceAttribute name is used, then the
	''' type's simple name if that attribute is absent or its name is empty. With neither a name nor
	''' a type, the result is an empty string.
	''' </summary>
	Public ReadOnly Property DefaultUserInterfaceName As String
		Get
			If String.IsNullOrEmpty(_defaultUserInterfaceName) Then
				If _defaultUserInterfaceType Is Nothing Then
					Return String.Empty
				Else
					Dim attributes = _defaultUserInterfaceType.GetCustomAttributes(GetType(UserInterfaceAttribute), False)
					If attributes.Count() > 0 Then
						Dim uiAttribute = CType(attributes.First(), UserInterfaceAttribute)
						If String.IsNullOrEmpty(uiAttribute.Name) Then
							Return _defaultUserInterfaceType.Name
						Else
							Return uiAttribute.Name
						End If
					Else
						Return _defaultUserInterfaceType.Name
					End If
				End If
			Else
				Return _defaultUserInterfaceName
			End If
		End Get
	End Property
	Public ReadOnly Property DefaultUserInterfaceType As Type
		Get
			Return _defaultUserInterfaceType
		End Get
	End Property
End Class

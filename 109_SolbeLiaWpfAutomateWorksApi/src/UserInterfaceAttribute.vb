''' <summary>
''' Class-level attribute giving a user interface an optional name, which may be left empty.
''' </summary>
<AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)>
Public Class UserInterfaceAttribute
	Inherits Attribute

	Private _name As String
	Sub New()

	End Sub
	Sub New(name As String)
		_name = name
	End Sub
	Public ReadOnly Property Name As String
		Get
			Return _name
		End Get
	End Property
End Class

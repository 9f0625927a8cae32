''' <summary>
''' Assembly-level marker attribute, allowed once, that carries no data.
''' </summary>
<AttributeUsage(AttributeTargets.Assembly, AllowMultiple:=False)>
Public Class ProjectAttribute
	Inherits Attribute

End Class

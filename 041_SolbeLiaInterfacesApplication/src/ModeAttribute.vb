''' <summary>
''' A marker attribute with no members that can be applied only to classes; NoneMode carries it.
''' </summary>
<AttributeUsage(AttributeTargets.Class)> _
Public Class ModeAttribute
  Inherits Attribute

End Class

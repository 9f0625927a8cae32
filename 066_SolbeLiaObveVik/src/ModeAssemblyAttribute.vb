''' <summary>
''' A marker attribute with no members that can be applied only to assemblies.
''' </summary>
<AttributeUsage(AttributeTargets.Assembly)> _
Public Class ModeAssemblyAttribute
  Inherits Attribute

End Class

''' <summary>
''' Marker attribute that can be applied only to assemblies and carries no data.
''' </summary>
<AttributeUsage(AttributeTargets.Assembly)> _
Public Class ComponentProcessorAssemblyAttribute
    Inherits Attribute

End Class

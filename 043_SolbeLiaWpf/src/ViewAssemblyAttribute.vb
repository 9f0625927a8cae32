''' <summary>
''' Marks an assembly whose types ViewFactory scans for views (<c>&lt;Assembly: ViewAssembly&gt;</c>).
''' </summary>
<AttributeUsage(AttributeTargets.Assembly, AllowMultiple:=False)>
Public NotInheritable Class ViewAssemblyAttribute
    Inherits Attribute

End Class

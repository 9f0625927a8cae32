''' <summary>
''' Used to mark an assembly as a source for activities.
''' </summary>
<AttributeUsage(AttributeTargets.Assembly, AllowMultiple:=False, Inherited:=True)>
Public NotInheritable Class ActivityLibraryAttribute
	Inherits Attribute

End Class

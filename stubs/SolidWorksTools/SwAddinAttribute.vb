' Stands in for SolidWorksTools (SolidWorks API tools): the attribute an add-in class carries, which its
' COM registration reads for the add-in's title, description and start-up flag.
Namespace SolidWorksTools

    <AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)>
    Public Class SwAddinAttribute
        Inherits Attribute

        Public Property Description As String = String.Empty
        Public Property Title As String = String.Empty
        Public Property LoadAtStartup As Boolean
    End Class

End Namespace

' Reflects over one assembly, named by the display string given at construction, and returns its
' classes, interfaces and enums, the methods of one type, or the values of one enum, each sorted
' by name. Every method parses the string into an AssemblyName and calls Assembly.Load again, so
' no assembly or type list is kept between calls. Results are turned into arrays with ToArray, so
' the sort runs once and callers get a fixed array.
Imports System.Reflection
Imports SolbeLia.Interfaces.Application

Public Class AssyBrowser
    Private ReadOnly _assyString As String = String.Empty

    Public Sub New(ByVal assyString As String)
        Me._assyString = assyString
    End Sub

    Public Function GetClassTypes() As IEnumerable(Of Type)
        Dim assyName As New AssemblyName(Me._assyString)

        Dim typesArray = Assembly.Load(assyName).GetTypes()
        Return (From t As Type In typesArray Where t.IsClass Order By t.Name).ToArray()
    End Function

    Public Function GetInterfaceTypes() As IEnumerable(Of Type)
        Dim assyName As New AssemblyName(Me._assyString)

        Dim typesArray = Assembly.Load(assyName).GetTypes()
        Return (From t As Type In typesArray Where t.IsInterface Order By t.Name).ToArray()
    End Function

    Public Function GetMethods(ByVal typeName As String) As IEnumerable(Of MethodInfo)
        Dim assyName As New AssemblyName(Me._assyString)

        ' The full type name is the assembly's simple name, a dot and the given name, so only
        ' types whose namespace equals the assembly name are found; for example, assembly
        ' SolidWorks.Interop.swconst and swSaveAsOptions_e give
        ' SolidWorks.Interop.swconst.swSaveAsOptions_e.
        Dim smtTypeName As String = String.Format("{0}.{1}", assyName.Name, typeName)
        ' Load assembly
        Dim assy As Assembly = Assembly.Load(assyName)
        ' Load type from assembly
        Dim tp As Type = assy.[GetType](smtTypeName)
        ' Get methods from type
        Dim methodinfoarray As MethodInfo() = tp.GetMethods()

        Return (From m As MethodInfo In methodinfoarray Order By m.Name).ToArray()
    End Function

    Public Function GetParameters(ByVal methodInfo As MethodInfo) As IEnumerable(Of ParameterInfo)
        Return methodInfo.GetParameters()
    End Function

    Public Function GetEnumValues(ByVal enumTypeName As String, Optional ByVal removePrefix As String = "") As IEnumerable(Of EnumValue)
        Dim assyName As New AssemblyName(Me._assyString)

        Dim smtTypeName As String = String.Format("{0}.{1}", assyName.Name, enumTypeName)
        ' Load assembly
        Dim assy As Assembly = Assembly.Load(assyName)
        ' Load type from assembly
        Dim res As Type = assy.[GetType](smtTypeName)
        ' A type that is not found and a type that is not an enum both lead to the
        ' ArgumentException below.
        If res IsNot Nothing AndAlso res.IsEnum Then
            Return EnumHelper.GetEnumsOrderedByName(res, removePrefix)
        Else
            Throw New ArgumentException(String.Format("Type name {0} is not an enum type.", enumTypeName))
        End If
    End Function

    Public Function GetEnumTypes() As IEnumerable(Of Type)
        Dim assyName As New AssemblyName(Me._assyString)

        Dim typesArray = Assembly.Load(assyName).GetTypes()
        Return (From t As Type In typesArray Where t.IsEnum Order By t.Name).ToArray()
    End Function

End Class

''' <summary>
''' Declares the scripting contract: a host keeps language, script text and debug flag and points at
''' an implementation, which a factory creates for a language name. An implementation takes objects
''' and assembly references, compiles the script, returning success and listing failures in
''' CompileErrors, exposes its methods and script object, and invokes a method by name.
''' </summary>
Public Interface IScriptHost

    Property Implementation() As IScriptHostImplementation

    Property EnableDebug() As Boolean

    Property Language() As String

    Property Script() As String

End Interface

Public Interface IScriptHostFactory
    Function CreateScriptHostImplementation(language As String) As IScriptHostImplementation
End Interface

Public Interface IScriptHostImplementation

    Sub AddObject(reference As ObjectReference)
    Sub AddReference(reference As AssemblyReference)
    Function Compile() As Boolean
    Function Invoke(methodName As String, parameters() As Object) As Object
    Function Invoke(methodName As String, parameter As Object) As Object
    Sub Reset()
    Function SupportsLanguage(language As String) As Boolean

    ReadOnly Property CompileErrors() As CompileErrorCollection

    Property EnableDebug() As Boolean

    ReadOnly Property IsCompiled() As Boolean

    Property Language() As String

    ReadOnly Property Methods() As MethodCollection

    Property Script() As String

    Property ScriptBaseClass() As Type

    ReadOnly Property ScriptObject() As Object

End Interface

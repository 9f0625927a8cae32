' Defines the exception family a script host raises: a common base plus subclasses for invocation
' failures, compilation failures and unsupported languages, so callers can catch them together or
' separately. Every class offers the protected serialization constructor. Only the compilation
' exception carries extra data, its collection of compile errors, which it writes and reads under
' the key "CompileErrors".
Imports System
Imports System.Runtime.Serialization

<Serializable>
Public Class ScriptHostException
    Inherits Exception

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    ''' <summary>
    ''' Rebuilds the exception from serialized data so the Serializable attribute can round-trip it.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub

End Class

<Serializable>
Public Class ScriptInvocationException
    Inherits ScriptHostException

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub

End Class

<Serializable>
Public Class ScriptCompilationException
    Inherits ScriptHostException

    ''' <summary>
    ''' Set only by the message-and-errors constructor or by deserialization; the other constructors
    ''' leave CompileErrors as Nothing.
    ''' </summary>
    Private ReadOnly _compileErrors As CompileErrorCollection
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        ' Must use the same key that GetObjectData writes, or GetValue cannot find the stored
        ' errors and throws.
        _compileErrors = CType(info.GetValue("CompileErrors", GetType(CompileErrorCollection)), CompileErrorCollection)
    End Sub

    Public Sub New(ByVal message As String, ByVal compileErrors As CompileErrorCollection)
        MyBase.New(message)
        _compileErrors = compileErrors
    End Sub

    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub

    Public ReadOnly Property CompileErrors() As CompileErrorCollection
        Get
            Return _compileErrors
        End Get
    End Property

    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Stored before the base data; the formatter needs CompileErrorCollection and CompileError
        ' to be serializable, which both are marked as.
        info.AddValue("CompileErrors", _compileErrors, GetType(CompileErrorCollection))
        MyBase.GetObjectData(info, context)
    End Sub

End Class

<Serializable>
Public Class InvalidScriptLanguageException
    Inherits ScriptHostException

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub

End Class

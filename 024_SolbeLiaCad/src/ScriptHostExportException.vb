''' <summary>
''' Defines the exceptions raised around script-driven export: a common base plus three subtypes,
''' for a script that fails validation, a component the script rejects, and an export the script
''' aborts. Only the validation subtype adds custom serialization, carrying its list of missing
''' method names under the "MissingMethods" key.
''' </summary>
<Serializable()> _
Public Class ScriptHostExportException
    Inherits Exception

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, inner As Exception)
        MyBase.New(message, inner)
    End Sub

    Public Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

<Serializable()> _
Public Class ScriptValidationFailedException
    Inherits ScriptHostExportException

    ''' <summary>
    ''' Names of required script methods that were not found; Nothing when the exception was built
    ''' without them.
    ''' </summary>
    Private _missingMethods As String()
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, missingMethods As String())
        MyBase.New(message)
        _missingMethods = missingMethods
    End Sub

    Public Sub New(message As String, inner As Exception)
        MyBase.New(message, inner)
    End Sub

    Public Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
        ' Reads the same "MissingMethods" key that GetObjectData writes, so the two must stay in
        ' step for the list to survive serialization.
        _missingMethods = DirectCast(info.GetValue("MissingMethods", GetType(String())), String())
    End Sub

    Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
        info.AddValue("MissingMethods", _missingMethods, GetType(String()))
    End Sub

    Public ReadOnly Property MissingMethods() As String()
        Get
            Return _missingMethods
        End Get
    End Property

End Class

''' <summary>
''' Raised when a script's validation call returns a value other than True or Nothing. Component and
''' Result hold the rejected component and that returned value.
''' </summary>
<Serializable()> _
Public Class ComponentValidationFailedException
    Inherits ScriptHostExportException

    Private _component As Component
    Private _result As Object

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, inner As Exception)
        MyBase.New(message, inner)
    End Sub

    ''' <summary>
    ''' Only base exception data is restored here; Component and Result are set solely by the
    ''' three-argument constructor.
    ''' </summary>
    Public Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public Sub New(message As String, component As Component, result As Object)
        MyBase.New(message)
        Me._component = component
        Me._result = result
    End Sub

    Public ReadOnly Property Component() As Component
        Get
            Return _component
        End Get
    End Property

    Public ReadOnly Property Result() As Object
        Get
            Return _result
        End Get
    End Property
End Class

''' <summary>
''' Raised when a script hook's return value asks to stop the export. Component and Result are
''' Nothing when only a message is given.
''' </summary>
<Serializable()> _
Public Class ExportAbortedByScriptException
    Inherits ScriptHostExportException

    Private _component As Component
    Private _result As Object


    Public Sub New(message As String)
        MyBase.New(message)

    End Sub

    Public Sub New(message As String, inner As Exception)
        MyBase.New(message, inner)
    End Sub

    Public Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public Sub New(message As String, component As Component, result As Object)
        MyBase.New(message)
        Me._component = component
        Me._result = result
    End Sub

    Public ReadOnly Property Component() As Component
        Get
            Return _component
        End Get
    End Property

    Public ReadOnly Property Result() As Object
        Get
            Return _result
        End Get
    End Property
End Class

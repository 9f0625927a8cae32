Imports System.Runtime.Serialization

''' <summary>
''' A vault call failed; the message says which and why.
''' </summary>
<Serializable>
Public Class EpdmException
    Inherits Exception

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

''' <summary>
''' A variable has no value for the file, configuration or folder asked for, or the vault does not
''' know it.
''' </summary>
<Serializable>
Public Class VariableNotFoundException
    Inherits EpdmException

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

''' <summary>
''' The vault holds no file at the path. Inside this namespace the name stands before
''' System.IO.FileNotFoundException, which it derives from.
''' </summary>
<Serializable>
Public Class FileNotFoundException
    Inherits IO.FileNotFoundException

    Public Sub New(message As String, fileName As String)
        MyBase.New(message, fileName)
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

''' <summary>
''' A PDM command could not do its work.
''' </summary>
<Serializable>
Public Class PdmCommandException
    Inherits Exception

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

''' <summary>
''' The file has no derived BOM of the name the PdmCadBomCommand asks for.
''' </summary>
<Serializable>
Public Class PdmCadBomException
    Inherits PdmCommandException

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

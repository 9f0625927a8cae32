' Defines two serializable exceptions for the number generator, both deriving from
' NumberGeneratorException and adding no state of their own. Each constructor hands its arguments
' straight to the base, so callers can catch either type specifically or both through the shared
' base.
Imports System.Runtime.Serialization

Namespace Exceptions
#Region "NoFreeNumbersException"
''' <summary>
''' Thrown If There Are No Free Numbers Left
''' </summary>
<Serializable>
Public Class NoFreeNumbersException
    Inherits NumberGeneratorException
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
    ''' <summary>
    ''' Keeps the underlying exception as the inner exception.
    ''' </summary>
    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub
    ''' <summary>
    ''' The runtime uses this to rebuild the exception during deserialization.
    ''' </summary>
    Public Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class
#End Region

#Region "DataTableFullException"
''' <summary>
''' Thrown If The DataTable Is Completely Filled
''' </summary>
<Serializable>
Public Class DataTableFullException
    Inherits NumberGeneratorException
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub
    Public Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class
#End Region
End Namespace

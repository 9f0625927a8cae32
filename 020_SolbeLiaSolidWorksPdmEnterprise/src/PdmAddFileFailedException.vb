' Serializable command exception with no data of its own; its protected constructor and
' GetObjectData only forward to the base.
Imports System
Imports System.Runtime.Serialization

<Serializable>
Public Class PdmAddFileFailedException
    Inherits PdmCommandException
    Public Sub New()
        MyBase.New
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub
End Class

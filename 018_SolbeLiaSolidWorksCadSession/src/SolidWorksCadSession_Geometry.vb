' Exceptions that carry the name of the item a selection attempt targeted, kept across
' serialization. SelectionException stores the name and round-trips it under the key
' "SelectionName"; SelectionFailedException adds no state and only forwards to it.
Imports System.Runtime.Serialization


Namespace SolbeLia.SolidWorks.CadSession

<Serializable()> Public MustInherit Class SelectionException
    Inherits ModelingException

    Private _selectionName As String

    Public Sub New(ByVal message As String, ByVal selectionName As String)
        MyBase.New(message)
        Me._selectionName = selectionName
    End Sub

    ''' <summary>
    ''' The deserialization constructor reads back the value GetObjectData stored, so the key must
    ''' match the one used there.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        Me._selectionName = info.GetString("SelectionName")
    End Sub

    Public ReadOnly Property SelectionName() As String
        Get
            Return Me._selectionName
        End Get
    End Property

    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)
        info.AddValue("SelectionName", Me._selectionName)
    End Sub
End Class

''' <summary>
''' Thrown when a name can be selected neither as a component nor as a cut-list folder.
''' </summary>
<Serializable()> Public Class SelectionFailedException
    Inherits SelectionException

    Public Sub New(ByVal message As String, ByVal selectionName As String)
        MyBase.New(message, selectionName)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub
End Class

End Namespace

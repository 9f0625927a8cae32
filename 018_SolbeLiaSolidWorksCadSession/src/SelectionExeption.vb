' Abstract exception base that carries the name of a selection alongside its message, and keeps
' that name across serialization by writing and reading it under the key "SelectionName".
Option Strict On
Option Explicit On

Imports System
Imports System.Runtime.Serialization
Imports SolbeLia.SolidWorks.Common

Namespace SolbeLia.SolidWorks.CadSession
    ''' <summary>
    ''' Exception raised during a selection or managing a selection.
    ''' </summary>
    <Serializable()>
    Public MustInherit Class SelectionExeption
        Inherits ModelingException

        Private _selectionName As String

        ''' <summary>
        ''' The name is stored as given, with no check, so SelectionName may return Nothing.
        ''' </summary>
        Public Sub New(ByVal message As String, ByVal selectionName As String)
            MyBase.New(message)
            _selectionName = selectionName
        End Sub


        Protected Sub New(ByVal info As SerializationInfo,
                          ByVal context As StreamingContext)
            MyBase.New(info, context)
            ' Reads the key written by GetObjectData, so both must use the same spelling or
            ' deserialization fails.
            _selectionName = info.GetString("SelectionName")
        End Sub

        Public ReadOnly Property SelectionName() As String
            Get
                Return _selectionName
            End Get
        End Property
        ''' <summary>
        ''' Overrides the method from System.Exception. See the .Net documentation for more information.
        ''' </summary>
        Public Overloads Overrides Sub GetObjectData(ByVal info As SerializationInfo,
                                                     ByVal context As StreamingContext)
            ' Calling the base first keeps the message and other inherited state, which the
            ' serialization constructor restores through MyBase.New.
            MyBase.GetObjectData(info, context)
            info.AddValue("SelectionName", _selectionName)
        End Sub

    End Class
End Namespace

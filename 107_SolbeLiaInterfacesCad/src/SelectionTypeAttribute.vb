' Tags a class with one or more SelectionType values, one per attribute instance.
Imports System

<AttributeUsage(AttributeTargets.Class, AllowMultiple:=True)>
Public Class SelectionTypeAttribute : Inherits Attribute
    Private ReadOnly _selectionType As SelectionType

    Public Sub New(ByVal selectionType As SelectionType)
        _selectionType = selectionType
    End Sub

    ''' <summary>
    ''' Chains to the single-argument constructor, so the version argument is not stored.
    ''' </summary>
    Public Sub New(ByVal selectionType As SelectionType, ByVal version As Integer)
        Me.New(selectionType)
    End Sub

    Public ReadOnly Property SelectionType As SelectionType
        Get
            Return _selectionType
        End Get
    End Property
End Class

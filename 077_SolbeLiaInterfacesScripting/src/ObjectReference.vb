' Pairs a name with an object instance and, optionally, a type, forming the unit that a script
' host implementation receives through AddObject.
Imports System

Public Class ObjectReference

    Private _instance As Object

    Private _instanceType As Type

    Private _name As String

    ''' <summary>
    ''' Leaves every property Nothing so they can be filled in afterwards.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' InstanceType stays Nothing here; only the three-argument form records a type explicitly.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal instance As Object)
        Me.Name = name
        Me.Instance = instance
    End Sub

    Public Sub New(ByVal name As String, ByVal instance As Object, ByVal instanceType As Type)
        Me.Name = name
        Me.Instance = instance
        Me.InstanceType = instanceType
    End Sub

    Public Property Instance() As Object
        Get
            Return _instance
        End Get
        Set
            _instance = value
        End Set
    End Property

    Public Property InstanceType() As Type
        Get
            Return _instanceType
        End Get
        Set
            _instanceType = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return _name
        End Get
        Set
            _name = value
        End Set
    End Property

End Class

' Immutable argument holders: the base class stores only a name, the generic subclass adds a typed
' value, and the string variant fixes that type to String. Both name and value are set once in the
' constructor and exposed read-only.
Imports SolbeLia.ObveVik.Activities.Api

''' <summary>
''' Represents argument within a command.
''' </summary>
Public Class CommandArgument

#Region "Constructor"

    ''' <summary>
    ''' The name is stored as given; Nothing or blank names are not rejected.
    ''' </summary>
    Sub New(ByVal name As String)
        _name = name
    End Sub

#End Region

#Region "Properties"

    Private ReadOnly _name As String
    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property

#End Region

End Class

''' <summary>
''' Represents argument within a command.
''' </summary>
Public Class CommandArgument(Of T)
    Inherits CommandArgument

#Region "Constructor"

    ''' <summary>
    ''' The value is stored as given and cannot change afterwards.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal value As T)
        MyBase.New(name)
        _value = value
    End Sub

#End Region

#Region "Properties"

    Private ReadOnly _value As T
    Public ReadOnly Property Value As T
        Get
            Return _value
        End Get
    End Property

#End Region

End Class

''' <summary>
''' Represents string argument within a command.
''' </summary>
Public Class StringCommandArgument
    Inherits CommandArgument(Of String)

#Region "Constructor"

    Public Sub New(ByVal name As String, ByVal value As String)
        MyBase.New(name, value)
    End Sub

#End Region


End Class

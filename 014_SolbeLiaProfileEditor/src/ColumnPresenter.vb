Imports System.ComponentModel
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library

''' <summary>
''' Represents a column reference and its name for UI purposes.
''' </summary>
Public Class ColumnPresenter
    Inherits PresenterBase

    Dim _name As String
    Dim _columnRef As String

    ''' <summary>
    ''' Creates a new instance of the ColumnPresenter class.
    ''' </summary>
    ''' <param name="serviceContainer">An IServiceContainer object.</param>
    ''' <param name="name">The name of the column.</param>
    ''' <param name="columnRef">The variable name of the column.</param>
    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, name As String, columnRef As String)
        MyBase.New(serviceContainer)
        ' Name and column ref are set only here; both properties are read-only, so a presenter
        ' never changes after creation.
        _name = name
        _columnRef = columnRef
    End Sub

    ''' <summary>
    ''' Gets the name of the column.
    ''' </summary>
    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property

    ''' <summary>
    ''' Gets the variable name (column ref) of the column.
    ''' </summary>
    Public ReadOnly Property ColumnRef As String
        Get
            Return _columnRef
        End Get
    End Property
End Class

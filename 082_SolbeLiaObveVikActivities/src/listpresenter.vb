' Wraps list sections and their columns in presenter objects that expose Id and Name for display.
' ListPresenter holds a ListSection, which may be Nothing. On demand it builds a
' DataColumnPresenter for each column and passes along the column's section, so callers can reach
' the underlying object.
Imports System.Linq

''' <summary>
''' Built by ListPresenter.Columns, which passes each column's Id, Name and section.
''' </summary>
Public Class DataColumnPresenter

    Friend Sub New(id As String, name As String)
        _id = id
        _name = name
    End Sub

    ''' <summary>
    ''' Sets Id and Name through the two-argument constructor, then keeps the section. The
    ''' two-argument form alone leaves DataColumnSection as Nothing.
    ''' </summary>
    Friend Sub New(id As String, name As String, columnSection As DataColumnSection)
        Me.New(id, name)
        _columnSection = columnSection
    End Sub

    Public ReadOnly Property Id As String
        Get
            Return _id
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property
    Public ReadOnly Property DataColumnSection As DataColumnSection
        Get
            Return _columnSection
        End Get
    End Property
    Private _id As String
    Private _name As String
    Private _columnSection As DataColumnSection

End Class
Public Class ListPresenter

    Friend Sub New(section As ListSection)
        _listSection = section
    End Sub

    Public ReadOnly Property Id As String
        Get
            ' A Nothing section stands for the blank entry, which shows an empty Id and Name.
            If _listSection Is Nothing Then Return String.Empty
            Return _listSection.Id
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            If _listSection Is Nothing Then Return String.Empty
            Return _listSection.Name
        End Get
    End Property
    Public ReadOnly Property ListSection As ListSection
        Get
            Return _listSection
        End Get
    End Property
    Public ReadOnly Property Columns() As IEnumerable(Of DataColumnPresenter)
        Get
            Dim result As New List(Of DataColumnPresenter)

            For Each column In _listSection.Columns
                result.Add(New DataColumnPresenter(column.Id, column.Name, column))
            Next
            ' Each read builds a new array, so changes to it never reach the section.
            Return result.ToArray
        End Get
    End Property

    Private _listSection As ListSection
End Class

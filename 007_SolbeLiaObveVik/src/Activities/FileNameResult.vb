' Holds the result of naming one file: its new name, its previous name, a directory and a
' dictionary of named values, all kept as plain properties over private fields with no checks.
Imports System.Collections.Generic

Namespace SolbeLia.ObveVik.Activities
Public Class FileNameResult
    Public Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(ByVal value As String)
            _FileName = value
        End Set
    End Property
    Public Property OldFileName() As String
        Get
            Return _OldFileName
        End Get
        Set(ByVal value As String)
            _OldFileName = value
        End Set
    End Property
    ''' <summary>
    ''' The constructor always starts this as a new empty dictionary, so it is never Nothing unless
    ''' a caller assigns Nothing; the setter replaces the whole dictionary.
    ''' </summary>
    Public Property VariableValues() As Dictionary(Of String, Object)
        Get
            Return _VariableValues
        End Get
        Set(ByVal value As Dictionary(Of String, Object))
            _VariableValues = value
        End Set
    End Property
    ''' <summary>
    ''' The constructor does not set this, so it stays Nothing until assigned.
    ''' </summary>
    Public Property DirectoryName() As String
        Get
            Return _DirectoryName
        End Get
        Set(ByVal value As String)
            _DirectoryName = value
        End Set
    End Property

#Region "Members"

    Private _FileName As String
    Private _OldFileName As String
    Private _VariableValues As Dictionary(Of String, Object)
    Private _DirectoryName As String

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Both names are stored exactly as given, including Nothing or empty strings.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal oldName As String)
        Me.VariableValues = New Dictionary(Of String, Object)()
        Me.FileName = name
        Me.OldFileName = oldName
    End Sub

#End Region

End Class
End Namespace

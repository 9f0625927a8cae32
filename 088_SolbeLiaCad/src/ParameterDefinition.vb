' Wraps one parameter definition XML element and reads its attributes live from that element, so
' edits to the element show through at once. DataColumnName resolves a column name by walking
' DataSet, then DataTable, then Column in the element's owning document, matching on the three ref
' attributes, and caches what it finds. The manager reference and the autofill list are held only
' for callers to set and fill.
Imports System.Xml.Linq
Imports SolbeLia.Interfaces
Imports <xmlns:data="http://www.solbelia.com/Schemas/Data.1.1.0.xsd">

Public Class ParameterDefinition

    Private _element As XElement
    Private _defManager As ParameterDefinitionManager
    Private _defaultValue As ParameterValue
    Private _dataColumnName As String

    Private _autoFillDefinitions As New List(Of AutoFillDefinition)

    ''' <summary>
    ''' Null is rejected because every property reads its attributes straight from this element.
    ''' </summary>
    Public Sub New(ByVal element As XElement)
        If element Is Nothing Then Throw New ArgumentNullException("element")
        Me._element = element
    End Sub

    Public Property [ParameterDefinitionManager]() As ParameterDefinitionManager
        Get
            Return Me._defManager
        End Get
        Set(ByVal value As ParameterDefinitionManager)
            Me._defManager = value
        End Set
    End Property

    Public ReadOnly Property DefaultValue() As ParameterValue
        Get
            Return ParameterValue.Empty
        End Get
    End Property

    Public ReadOnly Property ParameterPath() As String
        Get
            Return Me._element.@ParameterPath
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return Me._element.@Name
        End Get
    End Property

    Public ReadOnly Property Id() As String
        Get
            Return Me._element.@Id
        End Get
    End Property

    Public ReadOnly Property DataSetRef() As String
        Get
            Return Me._element.@DataSetRef
        End Get
    End Property

    Public ReadOnly Property DataTableRef() As String
        Get
            Return Me._element.@DataTableRef
        End Get
    End Property

    Public ReadOnly Property DataColumnRef() As String
        Get
            Return Me._element.@DataColumnRef
        End Get
    End Property


    Public ReadOnly Property DataColumnName() As String
        Get

            'When using DataColumnName, be sure to look up the column in the data store as the column name might be different than that stored in the parameter definition
            'because the column name could have changed due to the storage of rows, tables or sets to an external file and the keys changed.

            If Me._dataColumnName Is Nothing Then

                ' Searches the whole document, and the first DataSet with a matching Id wins.
                ' Tables and columns are matched the same way inside it.
                Dim dataSets = From ds In Me._element.Document...<data:DataSet> _
                    Where ds.@Id = Me._element.@DataSetRef _
                    Select ds

                If dataSets.Count > 0 Then

                    Dim dataTables = From dt In dataSets.First...<data:DataTable> _
                        Where dt.@Id = Me._element.@DataTableRef _
                        Select dt

                    If dataTables.Count > 0 Then

                        Dim dataColumns = From c In dataTables.First...<data:Column> _
                            Where c.@Id = Me._element.@DataColumnRef _
                            Select c

                        If dataColumns.Count > 0 Then
                            Me._dataColumnName = dataColumns.First.@Name
                        End If

                    End If

                End If

                ' Falls back to the raw ref when no column matches. For example, DataColumnRef
                ' "C7" on a column named "Width" gives "Width", but gives "C7" if no such column
                ' exists.
                If Me._dataColumnName Is Nothing Then Me._dataColumnName = Me._element.@DataColumnRef

            End If

            Return Me._dataColumnName
        End Get
    End Property

    ''' <summary>
    ''' Returns the live list, so a caller's adds and removes change this definition.
    ''' </summary>
    Public ReadOnly Property AutoFillDefinitions() As List(Of AutoFillDefinition)
        Get
            Return Me._autoFillDefinitions
        End Get
    End Property

End Class

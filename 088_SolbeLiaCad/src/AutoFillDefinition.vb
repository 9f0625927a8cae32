' Wraps one AutoFill XML element and turns its attributes into properties, resolving some of them
' through other elements of the same XML document. ParameterPath climbs three levels to an
' ancestor and takes the PathParameter of the ParameterDefinition whose Id equals this element's
' ParameterRef. DataColumnName follows the parent's DataSetRef and DataTableRef, then this
' element's DataColumnRef, to a Column and takes its Name. ParameterPath, DataColumnName and
' Behaviour store their first resolved result in fields. The other attribute properties read the
' element again on every call.
Imports System.Xml.Linq

Public Class AutoFillDefinition


#Region "Constructor(s)"

    ''' <summary>
    ''' Every property reads from this element. ParameterPath also needs at least three ancestors
    ''' above it, and DataColumnName needs a parent and an owning document.
    ''' </summary>
    Sub New(ByVal definitionElement As XElement)
        _definition = definitionElement
    End Sub

#End Region

#Region "Public Properties"

    Dim _definition As XElement
    ''' <summary>
    ''' Nothing means the path is not resolved yet. String.Empty means the referenced
    ''' ParameterDefinition was not found.
    ''' </summary>
    Dim _parameterPath As String = Nothing
    Dim _columnRef As String
    Dim _dataFile As SolbeLia.Data.DataSource.DataFile = Nothing
    Dim _dataColumnName As String
    ''' <summary>
    ''' Nullable, so HasValue tells whether Behaviour has already parsed the attribute.
    ''' </summary>
    Dim _noMatchFoundBehaviour As NoMatchFoundBehaviour?

    Public ReadOnly Property ParameterPath() As String
        Get
            ' The AutoFill attributes are unqualified, so their names are built in the empty
            ' namespace.
            Dim genericNamespace As XNamespace = ""
            Dim parameterRef = genericNamespace.GetName("ParameterRef")
            Dim parameterDefinitionNamespace As XNamespace = "http://www.solbelia.com/Schemas/Cad/ParameterDefinition.1.1.0.xsd"
            Dim parameterDefinitionName = parameterDefinitionNamespace.GetName("ParameterDefinition")
            Dim idName = genericNamespace.GetName("Id")
            Dim parameterPathName = genericNamespace.GetName("ParameterPath")

            ' A missing or empty ParameterRef caches nothing. The property then returns Nothing
            ' and repeats the check on every call.
            If _parameterPath Is Nothing Then
                If String.IsNullOrEmpty(CStr(_definition.Attribute(parameterRef))) = False Then
                    Dim targetParameterDefinitionElement As XElement
                    ' Parent.Parent.Parent fails with a NullReferenceException if the element sits
                    ' fewer than three levels deep.
                    Dim ancestorDefinitionElement = _definition.Parent.Parent.Parent

                    ' Searches every ParameterDefinition below that ancestor, comparing its Id
                    ' text with ParameterRef.
                    Dim parameterDefinitions = From d In ancestorDefinitionElement.Descendants(parameterDefinitionName) _
                                                Select d _
                                                Where CStr(d.Attribute(idName)) = CStr(_definition.Attribute(parameterRef))

                    ' When several definitions share the Id, the first one in document order wins.
                    If parameterDefinitions.Count > 0 Then
                        targetParameterDefinitionElement = parameterDefinitions.First

                        ' If the matched definition has no ParameterPath attribute, CStr yields
                        ' Nothing, so the lookup runs again on the next call.
                        _parameterPath = CStr(targetParameterDefinitionElement.Attribute(parameterPathName))
                    Else
                        '*** The referenced parameter in the AutoFill definition cannot be found. ***
                        _parameterPath = String.Empty
                    End If
                End If
            End If

            Return _parameterPath
        End Get
    End Property

    Public ReadOnly Property ColumnRef() As String
        Get
            Dim genericNamespace As XNamespace = ""
            Dim dataColumnRefName = genericNamespace.GetName("DataColumnRef")

            ' CStr of a missing attribute gives Nothing, as it does in the other simple attribute
            ' properties.
            Return CStr(_definition.Attribute(dataColumnRefName))
        End Get
    End Property

    Public ReadOnly Property DataFile() As SolbeLia.Data.DataSource.DataFile
        Get
            Return _dataFile
        End Get
    End Property

    Public ReadOnly Property DataFileRef() As String
        Get
            Dim genericNamespace As XNamespace = ""
            Dim dataFileRefName = genericNamespace.GetName("DataFileRef")

            Return CStr(_definition.Attribute(dataFileRefName))
        End Get
    End Property

    Public ReadOnly Property QueryParameterRef() As String
        Get
            Dim genericNamspace As XNamespace = ""
            Dim queryParameterRefName = genericNamspace.GetName("QueryParameterRef")

            Return CStr(_definition.Attribute(queryParameterRefName))
        End Get
    End Property

    Public ReadOnly Property UseSourceValue() As Boolean
        Get
            Dim genericNamespace As XNamespace = ""
            Dim useSourceValueName = genericNamespace.GetName("UseSourceValue")

            ' The attribute text goes through VB's CBool, so "true" or "False" is accepted.
            Return CBool(CStr(_definition.Attribute(useSourceValueName)))
        End Get
    End Property

    Public ReadOnly Property DataColumnName() As String
        Get
            'Get the column name from the Column defined for the DataTable
            Dim dataNamespace As XNamespace = "http://www.solbelia.com/Schemas/Data.1.1.0.xsd"
            Dim dataSetName = dataNamespace.GetName("DataSet")
            Dim genericNamespace As XNamespace = ""
            Dim idName = genericNamespace.GetName("Id")
            Dim dataSetRefName = genericNamespace.GetName("DataSetRef")
            Dim dataTableName = dataNamespace.GetName("DataTable")
            Dim dataTableRefName = genericNamespace.GetName("DataTableRef")
            Dim columnName = dataNamespace.GetName("Column")
            Dim dataColumnRefName = genericNamespace.GetName("DataColumnRef")
            Dim nameName = genericNamespace.GetName("Name")

            If _dataColumnName Is Nothing Then
                Dim dataSource As XElement
                Dim dataTableList As IEnumerable(Of XElement)
                Dim targetColumn As XElement

                ' DataSetRef and DataTableRef come from the parent element, while DataColumnRef
                ' comes from this element. The DataSet search covers the whole document.
                Dim dataSetList = From ds In _definition.Document.Descendants(dataSetName) _
                                    Where CStr(ds.Attribute(idName)) = CStr(_definition.Parent.Attribute(dataSetRefName)) _
                                    Select ds

                If dataSetList.Count > 0 Then
                    dataSource = dataSetList.First

                    ' The table search stays inside the matched DataSet, so two sets can reuse a
                    ' table Id.
                    dataTableList = From dt In dataSource.Descendants(dataTableName) _
                                        Where CStr(dt.Attribute(idName)) = CStr(_definition.Parent.Attribute(dataTableRefName)) _
                                        Select dt

                    If dataTableList.Count > 0 Then

                        Dim columnList = From c In dataTableList.First.Descendants(columnName) _
                                            Where CStr(c.Attribute(idName)) = CStr(_definition.Attribute(dataColumnRefName)) _
                                            Select c

                        If columnList.Count > 0 Then
                            targetColumn = columnList.First

                            _dataColumnName = CStr(targetColumn.Attribute(nameName))
                        End If
                    End If
                End If

                ' This fallback runs if any step finds nothing or the Column has no Name. For
                ' example, DataColumnRef "C1" with no Column whose Id is "C1" returns "C1". The
                ' result is cached, so later document edits are not seen.
                If _dataColumnName Is Nothing Then
                    _dataColumnName = CStr(_definition.Attribute(dataColumnRefName))
                End If
            End If

            Return _dataColumnName
        End Get
    End Property

    Public Enum NoMatchFoundBehaviour
        DoNothing
        ClearDependentValues
    End Enum

    Public ReadOnly Property Behaviour() As NoMatchFoundBehaviour
        Get
            Dim genericNamespace As XNamespace = ""
            Dim behaviourName = genericNamespace.GetName("NoMatchFoundBehaviour")

            If _noMatchFoundBehaviour.HasValue = False Then
                ' Enum.Parse with this overload is case-sensitive, so the text must be "DoNothing"
                ' or "ClearDependentValues", or "0" or "1". A missing attribute makes Parse throw.
                _noMatchFoundBehaviour = CType([Enum].Parse(GetType(NoMatchFoundBehaviour), CStr(_definition.Attribute(behaviourName))), NoMatchFoundBehaviour)
            End If

            Return _noMatchFoundBehaviour.Value
        End Get
    End Property

#End Region


End Class

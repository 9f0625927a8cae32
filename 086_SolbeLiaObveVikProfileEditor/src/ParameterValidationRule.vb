Imports System.Xml.Linq
Imports Microsoft.Win32

''' <summary>
''' The ErrorContent of the returned result is always a ValidationInfo, which
''' ParameterDefinitionIconConverter casts to read the error count.
''' </summary>
Public Class ParameterValidationRule
    Inherits System.Windows.Controls.ValidationRule

    ''' <summary>
    ''' Validates parameter definition within profile
    ''' </summary>
    ''' <param name="value">Xelement - parameter definition</param>
    ''' <param name="cultureInfo">not used</param>
    ''' <returns>Validation result</returns>
    Public Overrides Function Validate(
        ByVal value As Object,
        ByVal cultureInfo As System.Globalization.CultureInfo
    ) As System.Windows.Controls.ValidationResult

        'init
        Dim ns As XNamespace = XNamespace.Get("")
        Dim parameterType As XName = ns.GetName("ParameterType")
        Dim parameterElement As XElement = TryCast(value, XElement)
        Dim validationResult As New ValidationInfo()

        If parameterElement Is Nothing Then
            validationResult.Errors.Add("parameterElement is null.")
        Else
            ' Validate parameter of type list
            Dim t As String = My.InternalXmlHelper.AttributeValue(parameterElement, parameterType)
            ' Only list types are checked. Any other or missing ParameterType yields an empty
            ' ValidationInfo and so a valid result.
            If t = "List" OrElse
                t = "HierarchicalList" Then
                validationResult.Add(ValidateListParameter(parameterElement))
            End If
        End If
        ' Warnings alone also make the result invalid, because IsValid needs both lists empty.
        Return New System.Windows.Controls.ValidationResult(validationResult.IsValid, validationResult)
    End Function

    ''' <summary>
    '''  Validates parameter definition of type list
    ''' </summary>
    ''' <param name="parameterElement">parameter definition</param>
    ''' <returns>validation results (errors and warnings)</returns>
    Private Function ValidateListParameter(ByVal parameterElement As XElement) As ValidationInfo

        'init
        Dim ns As XNamespace = XNamespace.Get("")
        ' Attribute names are in no namespace, while DataSet, DataTable and Column elements
        ' are in the Data schema namespace. Every level is looked up by Id first and by Name
        ' only as a fallback. The whole document of parameterElement is searched, so the
        ' element must belong to an XDocument.
        Dim datasetref As XName = ns.GetName("DataSetRef")
        Dim nsData As XNamespace = XNamespace.Get("http://www.solbelia.com/Schemas/Data.1.1.0.xsd")
        Dim dataset As XName = nsData.GetName("DataSet")
        Dim id As XName = ns.GetName("Id")
        Dim name As XName = ns.GetName("Name")
        Dim datatableref As XName = ns.GetName("DataTableRef")
        Dim datatable As XName = nsData.GetName("DataTable")
        Dim datacolumnref As XName = ns.GetName("DataColumnRef")
        Dim dataColumn As XName = nsData.GetName("Column")
        Dim validationInfo As New ValidationInfo()

        'check whether dataset is selected
        If String.IsNullOrEmpty(My.InternalXmlHelper.AttributeValue(parameterElement, datasetref)) Then
            ' An absent or empty DataSetRef is an error and ends the checks.
            validationInfo.Errors.Add("DataSet is not selected.")
        Else
            'get dataset having id equal to dataset reference
            Dim ds = From d In parameterElement.Document.Descendants(dataset)
                     Where My.InternalXmlHelper.AttributeValue(d, id) = My.InternalXmlHelper.AttributeValue(parameterElement, datasetref)
            Select d

            'check whether profile contains such dataset
            If ds.Count = 0 Then

                'search for dataset by name, to detect problems caused by profile conversion
                ds = parameterElement.Document.Descendants(dataset).Where(Function(d)
                                                                              ' A match by Name only downgrades the problem to
                                                                              ' warnings, and the table and column checks are then
                                                                              ' skipped.
                                                                              Return My.InternalXmlHelper.AttributeValue(d, name) = My.InternalXmlHelper.AttributeValue(parameterElement, datasetref)
                                                                          End Function).Select(Function(d) d)

                'if no datasets were found, then raise an error
                If ds.Count = 0 Then
                    ' Only a dataset missing by both Id and Name is an error. For tables and
                    ' columns the same case gives warnings only.
                    validationInfo.Errors.Add(String.Format("Dataset ""{0}"" is not defined.", My.InternalXmlHelper.AttributeValue(parameterElement, datasetref)))

                Else
                    'found dataset, add warning to recommend update of dataset reference
                    validationInfo.Warnings.Add("Dataset is refererenced by name. This may be caused by profile conversion.")
                    validationInfo.Warnings.Add("ObveVik may work correctly, but it is recommended to re-select the dataset manually from the list to avoid problems in future.")
                End If

            Else
                'get table
                If String.IsNullOrEmpty(My.InternalXmlHelper.AttributeValue(parameterElement, datatableref)) Then
                    ' Only the first dataset with a matching Id is searched, and only its
                    ' descendants.
                    validationInfo.Errors.Add("DataTable is not selected.")
                Else
                    'get table having reference id equal to datatableref
                    Dim tbls = From t In ds.First.Descendants(datatable)
                               Where My.InternalXmlHelper.AttributeValue(t, id) = My.InternalXmlHelper.AttributeValue(parameterElement, datatableref)
                    Select t

                    'check whether dataset contains specified table
                    If tbls.Count < 1 Then

                        'search for table by name, to detect problems caused by profile conversion
                        tbls = ds.First.Descendants(datatable).Where(Function(t)
                                                                         ' DataTableRef is compared against the table's Name
                                                                         ' attribute here. A name match skips the column
                                                                         ' check.
                                                                         Return My.InternalXmlHelper.AttributeValue(t, name) = My.InternalXmlHelper.AttributeValue(parameterElement, datatableref)
                                                                     End Function).Select(Function(t) t)

                        'if no tables were found, then add a warning
                        If tbls.Count = 0 Then
                            ' A table missing by Id and Name is reported as warnings, not an
                            ' error, so the result is invalid but the icon shows a warning.
                            validationInfo.Warnings.Add(String.Format("DataTable ""{0}"" is not defined. This may be due to profile conversion.", My.InternalXmlHelper.AttributeValue(parameterElement, datatableref)))
                            validationInfo.Warnings.Add("ObveVik may work correctly, but it is recommended to update tables and to re-select the table manually from the list.")

                        Else
                            'found table, add warning to recommend update of table reference
                            validationInfo.Warnings.Add("DataTable is refererenced by name. This may be caused by profile conversion.")
                            validationInfo.Warnings.Add("ObveVik may work correctly, but it is recommended to re-select the table from the list to avoid problems in future.")
                        End If
                    Else
                        'get data column reference
                        If String.IsNullOrEmpty(My.InternalXmlHelper.AttributeValue(parameterElement, datacolumnref)) Then
                            ' An empty DataColumnRef is only reported once the table has
                            ' resolved by Id.
                            validationInfo.Errors.Add("Data column is not selected.")
                        Else
                            'get column having reference id equal to datacolumnref
                            Dim columns = From c In tbls.First.Descendants(dataColumn)
                                          Where My.InternalXmlHelper.AttributeValue(c, id) = My.InternalXmlHelper.AttributeValue(parameterElement, datacolumnref)
                                        Select c

                            'check whether table contains such column
                            If columns.Count = 0 Then

                                'search for column by name, to detect problems caused by profile conversion
                                columns = tbls.First.Descendants(dataColumn).Where(Function(c)
                                                                                       ' Columns are searched only within the first table
                                                                                       ' with a matching Id.
                                                                                       Return My.InternalXmlHelper.AttributeValue(c, name) = My.InternalXmlHelper.AttributeValue(parameterElement, datacolumnref)
                                                                                   End Function).Select(Function(c) c)

                                'if no column found then add a warning
                                If columns.Count = 0 Then
                                    validationInfo.Warnings.Add(String.Format("Column ""{0}"" is not defined. This may be due to profile conversion.", My.InternalXmlHelper.AttributeValue(parameterElement, datacolumnref)))
                                    validationInfo.Warnings.Add(String.Format("ObveVik may work correctly, but it is recommended to update tables and to re-select the column from the list.", My.InternalXmlHelper.AttributeValue(tbls.First, name)))

                                Else
                                    'found column, add warning to recommend update of column reference
                                    validationInfo.Warnings.Add("Column is refererenced by name. This may be caused by profile conversion.")
                                    validationInfo.Warnings.Add("ObveVik may work correctly, but it is recommended to re-select the column from list to avoid problems in future.")
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Each path adds exactly one error, two warnings, or nothing.
        Return validationInfo
    End Function

End Class

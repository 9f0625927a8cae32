' Stand-in for the SOLIDWORKS Document Manager interop (SolidWorks.Interop.swdocumentmgr): the objects the
' application hands out. They read and change the document store of their file; Save writes it back to disk.

Imports System.IO
Imports System.Xml.Linq

Namespace SolidWorks.Interop.swdocumentmgr

    Friend Class DmDocument
        Implements SwDMDocument, SwDMDocument12, SwDMDocument26

        Private ReadOnly _application As DmApplication
        Private ReadOnly _path As String
        Private ReadOnly _readOnly As Boolean
        Friend ReadOnly Data As DmFile

        Friend Sub New(application As DmApplication, path As String, data As DmFile, isReadOnly As Boolean)
            _application = application
            _path = path
            Me.Data = data
            _readOnly = isReadOnly
        End Sub

        Friend ReadOnly Property Application As DmApplication
            Get
                Return _application
            End Get
        End Property

        Public ReadOnly Property FullName As String Implements ISwDMDocument.FullName
            Get
                Return _path
            End Get
        End Property

        Public Property Title As String Implements ISwDMDocument.Title
            Get
                Return Data.Title
            End Get
            Set(value As String)
                Data.Title = value
            End Set
        End Property

        Public Property Author As String Implements ISwDMDocument.Author
            Get
                Return Data.Author
            End Get
            Set(value As String)
                Data.Author = value
            End Set
        End Property

        Public Property Comments As String Implements ISwDMDocument.Comments
            Get
                Return Data.Comments
            End Get
            Set(value As String)
                Data.Comments = value
            End Set
        End Property

        Public Property Subject As String Implements ISwDMDocument.Subject
            Get
                Return Data.Subject
            End Get
            Set(value As String)
                Data.Subject = value
            End Set
        End Property

        Public Property Keywords As String Implements ISwDMDocument.Keywords
            Get
                Return Data.Keywords
            End Get
            Set(value As String)
                Data.Keywords = value
            End Set
        End Property

        Public ReadOnly Property ConfigurationManager As SwDMConfigurationMgr Implements ISwDMDocument.ConfigurationManager
            Get
                Return New DmConfigurationManager(Me)
            End Get
        End Property

        Public Function GetCustomPropertyNames() As Object Implements ISwDMDocument.GetCustomPropertyNames
            Return Data.Properties.Names()
        End Function

        Public Function GetCustomPropertyValues(FieldName As String, ByRef FieldType As SwDmCustomInfoType, ByRef LinkedTo As String) As String Implements ISwDMDocument.GetCustomPropertyValues
            Return Data.Properties.GetValue(FieldName, FieldType, LinkedTo)
        End Function

        Public Function GetCustomProperty(FieldName As String, ByRef FieldType As SwDmCustomInfoType) As String Implements ISwDMDocument.GetCustomProperty
            Dim linkedTo As String = Nothing
            Return Data.Properties.GetValue(FieldName, FieldType, linkedTo)
        End Function

        Public Function AddCustomProperty(FieldName As String, FieldType As SwDmCustomInfoType, FieldValue As String) As Boolean Implements ISwDMDocument.AddCustomProperty
            Return Data.Properties.Add(FieldName, FieldType, FieldValue)
        End Function

        Public Function DeleteCustomProperty(FieldName As String) As Boolean Implements ISwDMDocument.DeleteCustomProperty
            Return Data.Properties.Delete(FieldName)
        End Function

        Public Sub SetCustomProperty(FieldName As String, FieldValue As String) Implements ISwDMDocument.SetCustomProperty
            Data.Properties.SetValue(FieldName, FieldValue)
        End Sub

        Public Function GetSheets() As Object Implements ISwDMDocument.GetSheets
            If Data.Sheets.Count = 0 Then Return Nothing
            Return Data.Sheets.Select(Function(s) CObj(New DmSheet(s))).ToArray()
        End Function

        Public Function GetViews() As Object Implements ISwDMDocument.GetViews
            Dim views = Data.Sheets.SelectMany(Function(s) s.Views).ToList()
            If views.Count = 0 Then Return Nothing
            Return views.Select(Function(v) CObj(New DmView(v))).ToArray()
        End Function

        Public Function GetActiveSheetName() As String Implements ISwDMDocument.GetActiveSheetName
            If Not String.IsNullOrEmpty(Data.ActiveSheet) Then Return Data.ActiveSheet
            If Data.Sheets.Count = 0 Then Return String.Empty
            Return Data.Sheets(0).Name
        End Function

        Public Function GetCutListItems2() As Object Implements ISwDMDocument.GetCutListItems2
            If Data.CutLists.Count = 0 Then Return Nothing
            Return Data.CutLists.Select(Function(c) CObj(New DmCutListItem(c))).ToArray()
        End Function

        Public Function GetSwDmSettingInteger(Setting As Integer) As Integer Implements ISwDMDocument.GetSwDmSettingInteger
            Dim value As Integer
            If Not Data.IntegerSettings.TryGetValue(Setting, value) Then
                Throw New Runtime.InteropServices.COMException(String.Format("Setting {0} is not stored in {1}.", Setting, _path))
            End If
            Return value
        End Function

        Public Function GetSwDmSettingToggle(Setting As Integer) As Boolean Implements ISwDMDocument.GetSwDmSettingToggle
            Dim value As Boolean
            If Not Data.ToggleSettings.TryGetValue(Setting, value) Then
                Throw New Runtime.InteropServices.COMException(String.Format("Setting {0} is not stored in {1}.", Setting, _path))
            End If
            Return value
        End Function

        Public Function GetTableNames(TableType As SwDmTableType) As Object Implements ISwDMDocument.GetTableNames
            Return Data.Tables.Where(Function(t) t.Type = TableType).Select(Function(t) t.Name).ToArray()
        End Function

        Public Function GetTable(TableName As String) As SwDMTable Implements ISwDMDocument.GetTable
            Dim table = Data.Tables.FirstOrDefault(Function(t) t.Name = TableName)
            If table Is Nothing Then Return Nothing
            Return New DmTable(table)
        End Function

        ''' <summary>
        ''' Writes the reference list of the active configuration: the first swFile names this document, the
        ''' swModel that points at it holds one swReference per component ("Bolt-3" gives swName "Bolt" and
        ''' swReferenceNumber "3").
        ''' </summary>
        Public Sub GetXmlStream(FileName As String, ByRef Result As SwDmXmlDataError) Implements ISwDMDocument.GetXmlStream
            Try
                Dim model As New XElement("swModel", New XAttribute("swFileRef", 1))
                Dim configuration = Data.FindConfiguration(Data.ActiveConfiguration)
                If configuration IsNot Nothing Then
                    For Each component In configuration.Components
                        Dim name = If(component.Name, String.Empty)
                        Dim number = String.Empty
                        Dim dash = name.LastIndexOf("-"c)
                        If dash > 0 AndAlso name.Substring(dash + 1).All(AddressOf Char.IsDigit) AndAlso dash < name.Length - 1 Then
                            number = name.Substring(dash + 1)
                            name = name.Substring(0, dash)
                        End If
                        model.Add(New XElement("swReference",
                            New XAttribute("swName", name),
                            New XAttribute("swReferenceNumber", number),
                            New XAttribute("swPath", If(component.Path, String.Empty))))
                    Next
                End If
                Dim document As New XDocument(New XElement("swDocument",
                    New XElement("swFile", New XAttribute("id", 1), New XAttribute("swPath", _path)),
                    model))
                document.Save(FileName)
                Result = SwDmXmlDataError.swDmXmlDataErrorNone
            Catch ex As IOException
                Result = SwDmXmlDataError.swDmXmlDataErrorFail
            End Try
        End Sub

        Public Function GetAllExternalReferences4(pSrcOption As SwDMSearchOption, ByRef brokenRefVar As Object, ByRef isVirtual As Object, ByRef timeStamp As Object) As Object Implements ISwDMDocument.GetAllExternalReferences4
            Dim references = Data.ExternalReferences()
            If references.Count = 0 Then
                brokenRefVar = Nothing
                isVirtual = Nothing
                timeStamp = Nothing
                Return Nothing
            End If
            brokenRefVar = references.Select(Function(r) If(File.Exists(r.Path), 0, 1)).ToArray()
            isVirtual = references.Select(Function(r) r.Virtual).ToArray()
            timeStamp = references.Select(Function(r) If(File.Exists(r.Path), CObj(File.GetLastWriteTime(r.Path)), Nothing)).ToArray()
            Return references.Select(Function(r) r.Path).ToArray()
        End Function

        Public Sub ReplaceReference(OldPath As String, NewPath As String) Implements ISwDMDocument.ReplaceReference
            Data.ReplaceReference(OldPath, NewPath)
        End Sub

        Public Function Save() As SwDmDocumentSaveError Implements ISwDMDocument.Save
            If _readOnly Then Return SwDmDocumentSaveError.swDmDocumentSaveErrorReadOnly
            Return SaveAs(_path)
        End Function

        Public Function SaveAs(FileName As String) As SwDmDocumentSaveError Implements ISwDMDocument.SaveAs
            Try
                Data.Save(FileName)
                Return SwDmDocumentSaveError.swDmDocumentSaveErrorSuccess
            Catch ex As IOException
                Return SwDmDocumentSaveError.swDmDocumentSaveErrorFail
            Catch ex As UnauthorizedAccessException
                Return SwDmDocumentSaveError.swDmDocumentSaveErrorReadOnly
            End Try
        End Function

        Public Sub CloseDoc() Implements ISwDMDocument.CloseDoc
        End Sub
    End Class

    Friend Class DmConfigurationManager
        Implements SwDMConfigurationMgr, SwDMConfigurationMgr2

        Private ReadOnly _document As DmDocument

        Friend Sub New(document As DmDocument)
            _document = document
        End Sub

        Public Function GetConfigurationNames() As Object Implements ISwDMConfigurationMgr.GetConfigurationNames
            If _document.Data.Configurations.Count = 0 Then Return Nothing
            Return _document.Data.Configurations.Select(Function(c) c.Name).ToArray()
        End Function

        Public Function GetActiveConfigurationName() As String Implements ISwDMConfigurationMgr.GetActiveConfigurationName
            Return _document.Data.ActiveConfiguration
        End Function

        Public Function GetConfigurationByName(ConfigName As String) As SwDMConfiguration Implements ISwDMConfigurationMgr.GetConfigurationByName
            Dim configuration = _document.Data.FindConfiguration(ConfigName)
            If configuration Is Nothing Then Return Nothing
            Return New DmConfiguration(_document, configuration)
        End Function

        Public Function GetConfigurationByName2(ConfigName As String, ByRef ErrorCode As SwDMConfigurationError) As SwDMConfiguration Implements ISwDMConfigurationMgr2.GetConfigurationByName2
            Dim result = GetConfigurationByName(ConfigName)
            ErrorCode = If(result Is Nothing, SwDMConfigurationError.swDMConfigurationError_NameNotFound, SwDMConfigurationError.swDMConfigurationError_None)
            Return result
        End Function
    End Class

    Friend Class DmConfiguration
        Implements SwDMConfiguration, SwDMConfiguration2, SwDMConfiguration5, SwDMConfiguration10, SwDMConfiguration14, SwDMConfiguration17

        Private ReadOnly _document As DmDocument
        Friend ReadOnly Data As DmConfigurationData

        Friend Sub New(document As DmDocument, data As DmConfigurationData)
            _document = document
            Me.Data = data
        End Sub

        Public ReadOnly Property Name As String Implements ISwDMConfiguration.Name
            Get
                Return Data.Name
            End Get
        End Property

        Public Function GetCustomPropertyNames() As Object Implements ISwDMConfiguration.GetCustomPropertyNames
            Return Data.Properties.Names()
        End Function

        Public Function GetCustomPropertyValues(FieldName As String, ByRef FieldType As SwDmCustomInfoType, ByRef LinkedTo As String) As String Implements ISwDMConfiguration.GetCustomPropertyValues
            Return Data.Properties.GetValue(FieldName, FieldType, LinkedTo)
        End Function

        Public Function GetCustomProperty(FieldName As String, ByRef FieldType As SwDmCustomInfoType) As String Implements ISwDMConfiguration.GetCustomProperty
            Dim linkedTo As String = Nothing
            Return Data.Properties.GetValue(FieldName, FieldType, linkedTo)
        End Function

        Public Function AddCustomProperty(FieldName As String, FieldType As SwDmCustomInfoType, FieldValue As String) As Boolean Implements ISwDMConfiguration.AddCustomProperty
            Return Data.Properties.Add(FieldName, FieldType, FieldValue)
        End Function

        Public Function DeleteCustomProperty(FieldName As String) As Boolean Implements ISwDMConfiguration.DeleteCustomProperty
            Return Data.Properties.Delete(FieldName)
        End Function

        Public Sub SetCustomProperty(FieldName As String, FieldValue As String) Implements ISwDMConfiguration.SetCustomProperty
            Data.Properties.SetValue(FieldName, FieldValue)
        End Sub

        Public Function GetComponents() As Object Implements ISwDMConfiguration.GetComponents
            If Data.Components.Count = 0 Then Return Nothing
            Return Data.Components.Select(Function(c) CObj(New DmComponent(_document, c))).ToArray()
        End Function

        Public Function GetCutListItems() As Object Implements ISwDMConfiguration.GetCutListItems
            Return _document.GetCutListItems2()
        End Function

        Public Function GetMassProperties(ByRef status As SwDmMassPropError) As Object Implements ISwDMConfiguration.GetMassProperties
            If Data.MassProperties Is Nothing Then
                status = SwDmMassPropError.swDmMassPropErrorFail
                Return Nothing
            End If
            status = SwDmMassPropError.swDmMassPropErrorNone
            Return Data.MassProperties.ToArray()
        End Function

        Public Function GetPreviewBitmapBytes(ByRef result As SwDmPreviewError) As Object Implements ISwDMConfiguration.GetPreviewBitmapBytes
            If Data.Preview Is Nothing Then
                result = SwDmPreviewError.swDmPreviewErrorNoPreview
                Return Nothing
            End If
            result = SwDmPreviewError.swDmPreviewErrorNone
            Return Data.Preview.ToArray()
        End Function

        Public Function GetParentConfigurationName() As String Implements ISwDMConfiguration.GetParentConfigurationName
            Return If(Data.Parent, String.Empty)
        End Function

        Public ReadOnly Property BOMPartNoSource As Integer Implements ISwDMConfiguration.BOMPartNoSource
            Get
                Return Data.BomPartNoSource
            End Get
        End Property

        Public ReadOnly Property AlternateName As String Implements ISwDMConfiguration.AlternateName
            Get
                Return If(Data.AlternateName, String.Empty)
            End Get
        End Property

        Public ReadOnly Property ShowChildComponentsInBOM As Integer Implements ISwDMConfiguration.ShowChildComponentsInBOM
            Get
                Return Data.ShowChildComponentsInBom
            End Get
        End Property

        Public ReadOnly Property ShowChildComponentsInBOM2 As Integer Implements ISwDMConfiguration.ShowChildComponentsInBOM2
            Get
                Return Data.ShowChildComponentsInBom
            End Get
        End Property
    End Class

    Friend Class DmComponent
        Implements SwDMComponent5, SwDMComponent10, SwDMComponent11

        Private ReadOnly _document As DmDocument
        Friend ReadOnly Data As DmComponentData

        Friend Sub New(document As DmDocument, data As DmComponentData)
            _document = document
            Me.Data = data
        End Sub

        Public ReadOnly Property Name As String Implements ISwDMComponent.Name
            Get
                Return Data.Name
            End Get
        End Property

        Public ReadOnly Property Name2 As String Implements ISwDMComponent.Name2
            Get
                Return Data.Name
            End Get
        End Property

        Public ReadOnly Property PathName As String Implements ISwDMComponent.PathName
            Get
                Return Data.Path
            End Get
        End Property

        Public ReadOnly Property ConfigurationName As String Implements ISwDMComponent.ConfigurationName
            Get
                Return If(Data.Configuration, String.Empty)
            End Get
        End Property

        Public ReadOnly Property ComponentReference As String Implements ISwDMComponent.ComponentReference
            Get
                Return If(Data.ComponentReference, String.Empty)
            End Get
        End Property

        Public ReadOnly Property IsVirtual As Boolean Implements ISwDMComponent.IsVirtual
            Get
                Return Data.Virtual
            End Get
        End Property

        Public ReadOnly Property ExcludeFromBOM As Integer Implements ISwDMComponent.ExcludeFromBOM
            Get
                Return Data.ExcludeFromBom
            End Get
        End Property

        Public Function IsSuppressed() As Boolean Implements ISwDMComponent.IsSuppressed
            Return Data.Suppressed
        End Function

        Public Function IsEnvelope() As Boolean Implements ISwDMComponent.IsEnvelope
            Return Data.Envelope
        End Function

        Public Function GetDocument2(bReadOnly As Boolean, searchOption As SwDMSearchOption, ByRef result As SwDmDocumentOpenError) As SwDMDocument Implements ISwDMComponent.GetDocument2
            Return _document.Application.Open(Data.Path, bReadOnly, result)
        End Function
    End Class

    Friend Class DmCutListItem
        Implements ISwDMCutListItem4

        Friend ReadOnly Data As DmCutListData

        Friend Sub New(data As DmCutListData)
            Me.Data = data
        End Sub

        Public ReadOnly Property Name As String Implements ISwDMCutListItem.Name
            Get
                Return Data.Name
            End Get
        End Property

        Public ReadOnly Property Quantity As Integer Implements ISwDMCutListItem.Quantity
            Get
                Return Data.Quantity
            End Get
        End Property

        Public ReadOnly Property CutlistType As swDMCutListType_e Implements ISwDMCutListItem.CutlistType
            Get
                Return Data.Type
            End Get
        End Property

        Public ReadOnly Property ExcludeFromCutlist As swDMCutListExclusionStatus_e Implements ISwDMCutListItem.ExcludeFromCutlist
            Get
                Return Data.Exclusion
            End Get
        End Property

        Public Function GetCustomPropertyNames() As Object Implements ISwDMCutListItem.GetCustomPropertyNames
            Return Data.Properties.Names()
        End Function

        Public Function GetCustomPropertyValue2(FieldName As String, ByRef FieldType As SwDmCustomInfoType, ByRef LinkedTo As String) As String Implements ISwDMCutListItem.GetCustomPropertyValue2
            Return Data.Properties.GetValue(FieldName, FieldType, LinkedTo)
        End Function

        Public Function AddCustomProperty(FieldName As String, FieldType As SwDmCustomInfoType, FieldValue As String) As Boolean Implements ISwDMCutListItem.AddCustomProperty
            Return Data.Properties.Add(FieldName, FieldType, FieldValue)
        End Function

        Public Function DeleteCustomProperty(FieldName As String) As Boolean Implements ISwDMCutListItem.DeleteCustomProperty
            Return Data.Properties.Delete(FieldName)
        End Function

        Public Sub SetCustomProperty(FieldName As String, FieldValue As String) Implements ISwDMCutListItem.SetCustomProperty
            Data.Properties.SetValue(FieldName, FieldValue)
        End Sub
    End Class

    Friend Class DmSheet
        Implements ISwDMSheet4

        Private ReadOnly _data As DmSheetData

        Friend Sub New(data As DmSheetData)
            _data = data
        End Sub

        Public ReadOnly Property Name As String Implements ISwDMSheet.Name
            Get
                Return _data.Name
            End Get
        End Property

        Public Function GetViews() As Object Implements ISwDMSheet.GetViews
            If _data.Views.Count = 0 Then Return Nothing
            Return _data.Views.Select(Function(v) CObj(New DmView(v))).ToArray()
        End Function

        Public Function GetPreviewPNGBitmapBytes(ByRef result As SwDmPreviewError) As Object Implements ISwDMSheet.GetPreviewPNGBitmapBytes
            If _data.Preview Is Nothing Then
                result = SwDmPreviewError.swDmPreviewErrorNoPreview
                Return Nothing
            End If
            result = SwDmPreviewError.swDmPreviewErrorNone
            Return _data.Preview.ToArray()
        End Function
    End Class

    Friend Class DmView
        Implements ISwDMView

        Private ReadOnly _data As DmViewData

        Friend Sub New(data As DmViewData)
            _data = data
        End Sub

        Public ReadOnly Property Name As String Implements ISwDMView.Name
            Get
                Return _data.Name
            End Get
        End Property

        Public ReadOnly Property ReferencedDocument As String Implements ISwDMView.ReferencedDocument
            Get
                Return If(_data.ReferencedDocument, String.Empty)
            End Get
        End Property

        Public ReadOnly Property ReferencedConfiguration As String Implements ISwDMView.ReferencedConfiguration
            Get
                Return If(_data.ReferencedConfiguration, String.Empty)
            End Get
        End Property
    End Class

    ''' <summary>A table; row 0 or the last row is the header row, as its header style says.</summary>
    Friend Class DmTable
        Implements SwDMTable, Table

        Private ReadOnly _data As DmTableData

        Friend Sub New(data As DmTableData)
            _data = data
        End Sub

        Public ReadOnly Property Name As String Implements ISwDMTable.Name
            Get
                Return _data.Name
            End Get
        End Property

        Public Function GetRowCount() As Integer Implements ISwDMTable.GetRowCount
            Return _data.Rows.Count
        End Function

        Public Function GetColumnCount() As Integer Implements ISwDMTable.GetColumnCount
            Return _data.Columns.Count
        End Function

        Public Function GetHeaderStyle() As SwDmTableHeaderStyle Implements ISwDMTable.GetHeaderStyle
            Return _data.HeaderStyle
        End Function

        ''' <summary>A column outside the table has no type: the value matches no member.</summary>
        Public Function GetColumnType(Column As Integer) As SwDmColumnType Implements ISwDMTable.GetColumnType
            If Column < 0 OrElse Column >= _data.Columns.Count Then Return CType(-1, SwDmColumnType)
            Return _data.Columns(Column)
        End Function

        Public Sub GetCellText(Row As Integer, Column As Integer, ByRef Text As String) Implements ISwDMTable.GetCellText
            Text = String.Empty
            If Row < 0 OrElse Row >= _data.Rows.Count Then Return
            Dim cells = _data.Rows(Row)
            If Column < 0 OrElse Column >= cells.Length Then Return
            Text = cells(Column)
        End Sub
    End Class

End Namespace

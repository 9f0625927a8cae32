' Stand-in for the SOLIDWORKS Document Manager interop (SolidWorks.Interop.swdocumentmgr): the document store.
' A document is a file on disk. The stand-in cannot read SOLIDWORKS' own format; it reads and writes its own
' XML form of what the Document Manager exposes, and the properties and configurations of the SOLIDWORKS
' stand-in's form (<StandInDocument>), as the Document Manager reads the files SOLIDWORKS saves. An empty file is a
' blank document. The form:
'   <SwDMDocument activeConfiguration="" activeSheet="" title="" author="" subject="" keywords="" comments="">
'     <Property name="" type="swDmCustomInfoText" value="" linkedTo=""/>
'     <Setting id="11" value="3"/>  <Toggle id="5" value="true"/>
'     <Reference path="" virtual="false"/>
'     <Configuration name="" parent="" alternateName="" bomPartNoSource="1" showChildComponentsInBOM="1">
'       <Property .../>
'       <Component name="Bolt-1" path="" configuration="" suppressed="false" virtual="false" envelope="false"
'                  excludeFromBOM="0" componentReference=""/>
'       <MassProperties>space separated numbers</MassProperties>  <Preview>base64</Preview>
'     </Configuration>
'     <CutListItem name="" type="swDMCutListType_Weldment" quantity="1" exclusion="swDMCutListStatus_Included">
'       <Property .../>
'     </CutListItem>
'     <Sheet name=""><View name="" referencedDocument="" referencedConfiguration=""/><Preview>base64</Preview></Sheet>
'     <Table name="" type="swDmTableTypeRevision" headerStyle="swDmTableHeaderStyleTop">
'       <Column type="swDmColumnTypeRevision"/> <Row><Cell>text</Cell></Row>
'     </Table>
'   </SwDMDocument>
' Enumeration attributes take the member name or its number; a property's type is written as its number, as the
' SOLIDWORKS stand-in writes it.

Imports System.Globalization
Imports System.IO
Imports System.Xml.Linq

Namespace SolidWorks.Interop.swdocumentmgr

    Friend Module XmlValues

        Friend Function AttrText(e As XElement, name As String) As String
            Dim a = e.Attribute(name)
            If a Is Nothing Then Return String.Empty
            Return a.Value
        End Function

        Friend Function AttrInt(e As XElement, name As String, fallback As Integer) As Integer
            Dim value As Integer
            If Integer.TryParse(AttrText(e, name), NumberStyles.Integer, CultureInfo.InvariantCulture, value) Then Return value
            Return fallback
        End Function

        Friend Function AttrBool(e As XElement, name As String) As Boolean
            Dim value As Boolean
            Boolean.TryParse(AttrText(e, name), value)
            Return value
        End Function

        Friend Function AttrEnum(Of T As Structure)(e As XElement, name As String, fallback As T) As T
            Dim raw = AttrText(e, name)
            If raw.Length = 0 Then Return fallback
            Return CType([Enum].Parse(GetType(T), raw, True), T)
        End Function

        Friend Function ChildBytes(e As XElement, name As String) As Byte()
            Dim child = e.Element(name)
            If child Is Nothing OrElse child.Value.Trim().Length = 0 Then Return Nothing
            Return Convert.FromBase64String(child.Value.Trim())
        End Function

    End Module

    Friend Class DmProperty
        Public Name As String
        Public Type As SwDmCustomInfoType
        Public Value As String
        Public LinkedTo As String
    End Class

    ''' <summary>Custom properties of a document, configuration or cut-list item; names compare without case.</summary>
    Friend Class DmPropertySet
        Public ReadOnly Items As New List(Of DmProperty)

        Public Function Find(name As String) As DmProperty
            Return Items.FirstOrDefault(Function(p) String.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function Names() As Object
            If Items.Count = 0 Then Return Nothing
            Return Items.Select(Function(p) p.Name).ToArray()
        End Function

        Public Function GetValue(name As String, ByRef type As SwDmCustomInfoType, ByRef linkedTo As String) As String
            Dim p = Find(name)
            If p Is Nothing Then
                type = SwDmCustomInfoType.swDmCustomInfoUnknown
                linkedTo = String.Empty
                Return Nothing
            End If
            type = p.Type
            linkedTo = p.LinkedTo
            Return p.Value
        End Function

        Public Function Add(name As String, type As SwDmCustomInfoType, value As String) As Boolean
            If String.IsNullOrEmpty(name) OrElse Find(name) IsNot Nothing Then Return False
            Items.Add(New DmProperty With {.Name = name, .Type = type, .Value = value, .LinkedTo = String.Empty})
            Return True
        End Function

        Public Function Delete(name As String) As Boolean
            Dim p = Find(name)
            If p Is Nothing Then Return False
            Items.Remove(p)
            Return True
        End Function

        Public Sub SetValue(name As String, value As String)
            Dim p = Find(name)
            If p IsNot Nothing Then p.Value = value
        End Sub

        Public Sub Read(parent As XElement)
            For Each e In parent.Elements("Property")
                Items.Add(New DmProperty With {
                    .Name = AttrText(e, "name"),
                    .Type = AttrEnum(e, "type", SwDmCustomInfoType.swDmCustomInfoText),
                    .Value = AttrText(e, "value"),
                    .LinkedTo = AttrText(e, "linkedTo")})
            Next
        End Sub

        Public Sub Write(parent As XElement)
            For Each p In Items
                parent.Add(New XElement("Property",
                    New XAttribute("name", p.Name),
                    New XAttribute("type", CInt(p.Type)),
                    New XAttribute("value", If(p.Value, String.Empty)),
                    New XAttribute("linkedTo", If(p.LinkedTo, String.Empty))))
            Next
        End Sub
    End Class

    Friend Class DmComponentData
        Public Name As String
        Public Path As String
        Public Configuration As String
        Public Suppressed As Boolean
        Public Virtual As Boolean
        Public Envelope As Boolean
        Public ExcludeFromBom As Integer
        Public ComponentReference As String
    End Class

    Friend Class DmConfigurationData
        Public Name As String
        Public Parent As String
        Public AlternateName As String
        Public BomPartNoSource As Integer
        Public ShowChildComponentsInBom As Integer
        Public ReadOnly Properties As New DmPropertySet
        Public ReadOnly Components As New List(Of DmComponentData)
        Public MassProperties As Double()
        Public Preview As Byte()
    End Class

    Friend Class DmCutListData
        Public Name As String
        Public Type As swDMCutListType_e
        Public Quantity As Integer
        Public Exclusion As swDMCutListExclusionStatus_e
        Public ReadOnly Properties As New DmPropertySet
    End Class

    Friend Class DmViewData
        Public Name As String
        Public ReferencedDocument As String
        Public ReferencedConfiguration As String
    End Class

    Friend Class DmSheetData
        Public Name As String
        Public ReadOnly Views As New List(Of DmViewData)
        Public Preview As Byte()
    End Class

    Friend Class DmTableData
        Public Name As String
        Public Type As SwDmTableType
        Public HeaderStyle As SwDmTableHeaderStyle
        Public ReadOnly Columns As New List(Of SwDmColumnType)
        Public ReadOnly Rows As New List(Of String())
    End Class

    Friend Class DmReferenceData
        Public Path As String
        Public Virtual As Boolean
    End Class

    ''' <summary>Everything the stand-in knows about one document file.</summary>
    Friend Class DmFile
        Public Title As String = String.Empty
        Public Author As String = String.Empty
        Public Subject As String = String.Empty
        Public Keywords As String = String.Empty
        Public Comments As String = String.Empty
        Public ActiveConfiguration As String = String.Empty
        Public ActiveSheet As String = String.Empty
        Public ReadOnly Properties As New DmPropertySet
        Public ReadOnly IntegerSettings As New Dictionary(Of Integer, Integer)
        Public ReadOnly ToggleSettings As New Dictionary(Of Integer, Boolean)
        Public ReadOnly References As New List(Of DmReferenceData)
        Public ReadOnly Configurations As New List(Of DmConfigurationData)
        Public ReadOnly CutLists As New List(Of DmCutListData)
        Public ReadOnly Sheets As New List(Of DmSheetData)
        Public ReadOnly Tables As New List(Of DmTableData)

        Public Function FindConfiguration(name As String) As DmConfigurationData
            Return Configurations.FirstOrDefault(Function(c) String.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>Reads a document file; Nothing when the file holds something other than the stand-in's form.</summary>
        Public Shared Function Load(path As String) As DmFile
            Dim result As New DmFile
            If New FileInfo(path).Length = 0 Then Return result
            Dim root As XElement
            Try
                root = XDocument.Load(path).Root
            Catch ex As System.Xml.XmlException
                Return Nothing
            End Try
            If root Is Nothing OrElse (root.Name.LocalName <> "SwDMDocument" AndAlso root.Name.LocalName <> "StandInDocument") Then Return Nothing

            result.ActiveConfiguration = AttrText(root, "activeConfiguration")
            ' A file saved by the SOLIDWORKS stand-in (stubs/SolidWorks.Interop.sldworks) marks its active configuration.
            If root.Name.LocalName = "StandInDocument" Then result.ActiveConfiguration = If(root.Elements("Configuration").Where(Function(c) AttrText(c, "active") = "true").Select(Function(c) AttrText(c, "name")).FirstOrDefault(), String.Empty)
            result.ActiveSheet = AttrText(root, "activeSheet")
            result.Title = AttrText(root, "title")
            result.Author = AttrText(root, "author")
            result.Subject = AttrText(root, "subject")
            result.Keywords = AttrText(root, "keywords")
            result.Comments = AttrText(root, "comments")
            result.Properties.Read(root)
            For Each e In root.Elements("Setting")
                result.IntegerSettings(AttrInt(e, "id", -1)) = AttrInt(e, "value", 0)
            Next
            For Each e In root.Elements("Toggle")
                result.ToggleSettings(AttrInt(e, "id", -1)) = AttrBool(e, "value")
            Next
            For Each e In root.Elements("Reference")
                result.References.Add(New DmReferenceData With {.Path = AttrText(e, "path"), .Virtual = AttrBool(e, "virtual")})
            Next
            For Each e In root.Elements("Configuration")
                Dim c As New DmConfigurationData With {
                    .Name = AttrText(e, "name"),
                    .Parent = AttrText(e, "parent"),
                    .AlternateName = AttrText(e, "alternateName"),
                    .BomPartNoSource = AttrInt(e, "bomPartNoSource", swDmBOMPartNumberSource.swDmBOMPartNumber_DocumentName),
                    .ShowChildComponentsInBom = AttrInt(e, "showChildComponentsInBOM", swDmShowChildComponentsInBOMResult.swDmShowChildComponentsInBOM_TRUE),
                    .Preview = ChildBytes(e, "Preview")}
                c.Properties.Read(e)
                ' The SOLIDWORKS stand-in writes an assembly's components beside its configurations: the active one's.
                For Each ce In e.Elements("Component").Concat(If(AttrText(e, "active") = "true", root.Elements("Component"), Enumerable.Empty(Of XElement)()))
                    c.Components.Add(New DmComponentData With {
                        .Name = AttrText(ce, "name"),
                        .Path = AttrText(ce, "path"),
                        .Configuration = AttrText(ce, "configuration"),
                        .Suppressed = AttrBool(ce, "suppressed"),
                        .Virtual = AttrBool(ce, "virtual"),
                        .Envelope = AttrBool(ce, "envelope"),
                        .ExcludeFromBom = AttrInt(ce, "excludeFromBOM", 0),
                        .ComponentReference = AttrText(ce, "componentReference")})
                Next
                Dim mass = e.Element("MassProperties")
                If mass IsNot Nothing Then
                    c.MassProperties = mass.Value.Split(New Char() {" "c, ControlChars.Tab, ControlChars.Lf, ControlChars.Cr}, StringSplitOptions.RemoveEmptyEntries).
                        Select(Function(s) Double.Parse(s, CultureInfo.InvariantCulture)).ToArray()
                End If
                result.Configurations.Add(c)
            Next
            For Each e In root.Elements("CutListItem")
                Dim item As New DmCutListData With {
                    .Name = AttrText(e, "name"),
                    .Type = AttrEnum(e, "type", swDMCutListType_e.swDMCutListType_SolidBody),
                    .Quantity = AttrInt(e, "quantity", 1),
                    .Exclusion = AttrEnum(e, "exclusion", swDMCutListExclusionStatus_e.swDMCutListStatus_Included)}
                item.Properties.Read(e)
                result.CutLists.Add(item)
            Next
            For Each e In root.Elements("Sheet")
                Dim sheet As New DmSheetData With {.Name = AttrText(e, "name"), .Preview = ChildBytes(e, "Preview")}
                For Each ve In e.Elements("View")
                    sheet.Views.Add(New DmViewData With {
                        .Name = AttrText(ve, "name"),
                        .ReferencedDocument = AttrText(ve, "referencedDocument"),
                        .ReferencedConfiguration = AttrText(ve, "referencedConfiguration")})
                Next
                result.Sheets.Add(sheet)
            Next
            For Each e In root.Elements("Table")
                Dim table As New DmTableData With {
                    .Name = AttrText(e, "name"),
                    .Type = AttrEnum(e, "type", SwDmTableType.swDmTableTypeGeneral),
                    .HeaderStyle = AttrEnum(e, "headerStyle", SwDmTableHeaderStyle.swDmTableHeaderStyleTop)}
                For Each ce In e.Elements("Column")
                    table.Columns.Add(AttrEnum(ce, "type", SwDmColumnType.swDmColumnTypeDescription))
                Next
                For Each re In e.Elements("Row")
                    table.Rows.Add(re.Elements("Cell").Select(Function(c) c.Value).ToArray())
                Next
                result.Tables.Add(table)
            Next
            Return result
        End Function

        Public Sub Save(path As String)
            Dim root As New XElement("SwDMDocument",
                New XAttribute("activeConfiguration", ActiveConfiguration),
                New XAttribute("activeSheet", ActiveSheet),
                New XAttribute("title", Title),
                New XAttribute("author", Author),
                New XAttribute("subject", Subject),
                New XAttribute("keywords", Keywords),
                New XAttribute("comments", Comments))
            Properties.Write(root)
            For Each kv In IntegerSettings
                root.Add(New XElement("Setting", New XAttribute("id", kv.Key), New XAttribute("value", kv.Value)))
            Next
            For Each kv In ToggleSettings
                root.Add(New XElement("Toggle", New XAttribute("id", kv.Key), New XAttribute("value", kv.Value)))
            Next
            For Each r In References
                root.Add(New XElement("Reference", New XAttribute("path", r.Path), New XAttribute("virtual", r.Virtual)))
            Next
            For Each c In Configurations
                Dim e As New XElement("Configuration",
                    New XAttribute("name", c.Name),
                    New XAttribute("parent", If(c.Parent, String.Empty)),
                    New XAttribute("alternateName", If(c.AlternateName, String.Empty)),
                    New XAttribute("bomPartNoSource", c.BomPartNoSource),
                    New XAttribute("showChildComponentsInBOM", c.ShowChildComponentsInBom))
                c.Properties.Write(e)
                For Each comp In c.Components
                    e.Add(New XElement("Component",
                        New XAttribute("name", comp.Name),
                        New XAttribute("path", comp.Path),
                        New XAttribute("configuration", If(comp.Configuration, String.Empty)),
                        New XAttribute("suppressed", comp.Suppressed),
                        New XAttribute("virtual", comp.Virtual),
                        New XAttribute("envelope", comp.Envelope),
                        New XAttribute("excludeFromBOM", comp.ExcludeFromBom),
                        New XAttribute("componentReference", If(comp.ComponentReference, String.Empty))))
                Next
                If c.MassProperties IsNot Nothing Then
                    e.Add(New XElement("MassProperties", String.Join(" ", c.MassProperties.Select(Function(d) d.ToString("R", CultureInfo.InvariantCulture)))))
                End If
                If c.Preview IsNot Nothing Then e.Add(New XElement("Preview", Convert.ToBase64String(c.Preview)))
                root.Add(e)
            Next
            For Each item In CutLists
                Dim e As New XElement("CutListItem",
                    New XAttribute("name", item.Name),
                    New XAttribute("type", item.Type.ToString()),
                    New XAttribute("quantity", item.Quantity),
                    New XAttribute("exclusion", item.Exclusion.ToString()))
                item.Properties.Write(e)
                root.Add(e)
            Next
            For Each sheet In Sheets
                Dim e As New XElement("Sheet", New XAttribute("name", sheet.Name))
                For Each v In sheet.Views
                    e.Add(New XElement("View",
                        New XAttribute("name", v.Name),
                        New XAttribute("referencedDocument", If(v.ReferencedDocument, String.Empty)),
                        New XAttribute("referencedConfiguration", If(v.ReferencedConfiguration, String.Empty))))
                Next
                If sheet.Preview IsNot Nothing Then e.Add(New XElement("Preview", Convert.ToBase64String(sheet.Preview)))
                root.Add(e)
            Next
            For Each table In Tables
                Dim e As New XElement("Table",
                    New XAttribute("name", table.Name),
                    New XAttribute("type", table.Type.ToString()),
                    New XAttribute("headerStyle", table.HeaderStyle.ToString()))
                For Each column In table.Columns
                    e.Add(New XElement("Column", New XAttribute("type", column.ToString())))
                Next
                For Each row In table.Rows
                    e.Add(New XElement("Row", row.Select(Function(cell) New XElement("Cell", cell))))
                Next
                root.Add(e)
            Next
            Dim document As New XDocument(root)
            document.Save(path)
        End Sub

        ''' <summary>
        ''' Paths this document refers to: stored references, components of every configuration and the
        ''' documents drawing views show, each once (paths compare without case).
        ''' </summary>
        Public Function ExternalReferences() As List(Of DmReferenceData)
            Dim result As New List(Of DmReferenceData)
            Dim add = Sub(path As String, isVirtual As Boolean)
                          If String.IsNullOrEmpty(path) Then Return
                          If result.Any(Function(r) String.Equals(r.Path, path, StringComparison.OrdinalIgnoreCase)) Then Return
                          result.Add(New DmReferenceData With {.Path = path, .Virtual = isVirtual})
                      End Sub
            For Each r In References
                add(r.Path, r.Virtual)
            Next
            For Each c In Configurations
                For Each comp In c.Components
                    add(comp.Path, comp.Virtual)
                Next
            Next
            For Each sheet In Sheets
                For Each v In sheet.Views
                    add(v.ReferencedDocument, False)
                Next
            Next
            Return result
        End Function

        Public Sub ReplaceReference(oldPath As String, newPath As String)
            For Each r In References.Where(Function(x) String.Equals(x.Path, oldPath, StringComparison.OrdinalIgnoreCase))
                r.Path = newPath
            Next
            For Each c In Configurations
                For Each comp In c.Components.Where(Function(x) String.Equals(x.Path, oldPath, StringComparison.OrdinalIgnoreCase))
                    comp.Path = newPath
                Next
            Next
            For Each sheet In Sheets
                For Each v In sheet.Views.Where(Function(x) String.Equals(x.ReferencedDocument, oldPath, StringComparison.OrdinalIgnoreCase))
                    v.ReferencedDocument = newPath
                Next
            Next
        End Sub
    End Class

End Namespace

'''<summary>
'''Represents a strongly typed in-memory cache of data.
'''</summary>
<Global.System.Serializable(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.ComponentModel.ToolboxItem(true),  _
 Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedDataSetSchema"),  _
 Global.System.Xml.Serialization.XmlRootAttribute("ResourceDataset"),  _
 Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.DataSet")>  _
Partial Public Class ResourceDataset
    Inherits Global.System.Data.DataSet
    
    Private tableSection As SectionDataTable
    
    Private tableSectionString As SectionStringDataTable
    
    Private tableLanguage As LanguageDataTable
    
    Private tableStringValue As StringValueDataTable
    
    Private tableControlCaption As ControlCaptionDataTable
    
    Private tableControlTooltip As ControlTooltipDataTable
    
    Private tableFormCaption As FormCaptionDataTable
    
    Private tableForm As FormDataTable
    
    Private tableFormControl As FormControlDataTable
    
    Private relationSection_String As Global.System.Data.DataRelation
    
    Private relationLanguage_Value As Global.System.Data.DataRelation
    
    Private relationString_Value As Global.System.Data.DataRelation
    
    Private relationLanguage_Caption As Global.System.Data.DataRelation
    
    Private relationControl_Caption As Global.System.Data.DataRelation
    
    Private relationLanguage_ToolTip As Global.System.Data.DataRelation
    
    Private relationControl_ToolTip As Global.System.Data.DataRelation
    
    Private relationLanguage_FormCaption As Global.System.Data.DataRelation
    
    Private relationForm_FormCaption As Global.System.Data.DataRelation
    
    Private relationForm_Control As Global.System.Data.DataRelation
    
    Private _schemaSerializationMode As Global.System.Data.SchemaSerializationMode = Global.System.Data.SchemaSerializationMode.ExcludeSchema
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Sub New()
        MyBase.New
        Me.BeginInit
        Me.InitClass
        Dim schemaChangedHandler As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
        AddHandler MyBase.Tables.CollectionChanged, schemaChangedHandler
        AddHandler MyBase.Relations.CollectionChanged, schemaChangedHandler
        Me.EndInit
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context, false)
        If (Me.IsBinarySerialized(info, context) = true) Then
            Me.InitVars(false)
            Dim schemaChangedHandler1 As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
            AddHandler Me.Tables.CollectionChanged, schemaChangedHandler1
            AddHandler Me.Relations.CollectionChanged, schemaChangedHandler1
            Return
        End If
        Dim strSchema As String = CType(info.GetValue("XmlSchema", GetType(String)),String)
        If (Me.DetermineSchemaSerializationMode(info, context) = Global.System.Data.SchemaSerializationMode.IncludeSchema) Then
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
            ds.ReadXmlSchema(New Global.System.Xml.XmlTextReader(New Global.System.IO.StringReader(strSchema)))
            If (Not (ds.Tables("Section")) Is Nothing) Then
                MyBase.Tables.Add(New SectionDataTable(ds.Tables("Section")))
            End If
            If (Not (ds.Tables("SectionString")) Is Nothing) Then
                MyBase.Tables.Add(New SectionStringDataTable(ds.Tables("SectionString")))
            End If
            If (Not (ds.Tables("Language")) Is Nothing) Then
                MyBase.Tables.Add(New LanguageDataTable(ds.Tables("Language")))
            End If
            If (Not (ds.Tables("StringValue")) Is Nothing) Then
                MyBase.Tables.Add(New StringValueDataTable(ds.Tables("StringValue")))
            End If
            If (Not (ds.Tables("ControlCaption")) Is Nothing) Then
                MyBase.Tables.Add(New ControlCaptionDataTable(ds.Tables("ControlCaption")))
            End If
            If (Not (ds.Tables("ControlTooltip")) Is Nothing) Then
                MyBase.Tables.Add(New ControlTooltipDataTable(ds.Tables("ControlTooltip")))
            End If
            If (Not (ds.Tables("FormCaption")) Is Nothing) Then
                MyBase.Tables.Add(New FormCaptionDataTable(ds.Tables("FormCaption")))
            End If
            If (Not (ds.Tables("Form")) Is Nothing) Then
                MyBase.Tables.Add(New FormDataTable(ds.Tables("Form")))
            End If
            If (Not (ds.Tables("FormControl")) Is Nothing) Then
                MyBase.Tables.Add(New FormControlDataTable(ds.Tables("FormControl")))
            End If
            Me.DataSetName = ds.DataSetName
            Me.Prefix = ds.Prefix
            Me.Namespace = ds.Namespace
            Me.Locale = ds.Locale
            Me.CaseSensitive = ds.CaseSensitive
            Me.EnforceConstraints = ds.EnforceConstraints
            Me.Merge(ds, false, Global.System.Data.MissingSchemaAction.Add)
            Me.InitVars
        Else
            Me.ReadXmlSchema(New Global.System.Xml.XmlTextReader(New Global.System.IO.StringReader(strSchema)))
        End If
        Me.GetSerializationData(info, context)
        Dim schemaChangedHandler As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
        AddHandler MyBase.Tables.CollectionChanged, schemaChangedHandler
        AddHandler Me.Relations.CollectionChanged, schemaChangedHandler
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property Section() As SectionDataTable
        Get
            Return Me.tableSection
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property SectionString() As SectionStringDataTable
        Get
            Return Me.tableSectionString
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property Language() As LanguageDataTable
        Get
            Return Me.tableLanguage
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property StringValue() As StringValueDataTable
        Get
            Return Me.tableStringValue
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property ControlCaption() As ControlCaptionDataTable
        Get
            Return Me.tableControlCaption
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property ControlTooltip() As ControlTooltipDataTable
        Get
            Return Me.tableControlTooltip
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property FormCaption() As FormCaptionDataTable
        Get
            Return Me.tableFormCaption
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property Form() As FormDataTable
        Get
            Return Me.tableForm
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property FormControl() As FormControlDataTable
        Get
            Return Me.tableFormControl
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.BrowsableAttribute(true),  _
     Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible)>  _
    Public Overrides Property SchemaSerializationMode() As Global.System.Data.SchemaSerializationMode
        Get
            Return Me._schemaSerializationMode
        End Get
        Set
            Me._schemaSerializationMode = value
        End Set
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public Shadows ReadOnly Property Tables() As Global.System.Data.DataTableCollection
        Get
            Return MyBase.Tables
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public Shadows ReadOnly Property Relations() As Global.System.Data.DataRelationCollection
        Get
            Return MyBase.Relations
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Overrides Sub InitializeDerivedDataSet()
        Me.BeginInit
        Me.InitClass
        Me.EndInit
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Overrides Function Clone() As Global.System.Data.DataSet
        Dim cln As ResourceDataset = CType(MyBase.Clone,ResourceDataset)
        cln.InitVars
        cln.SchemaSerializationMode = Me.SchemaSerializationMode
        Return cln
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Overrides Function ShouldSerializeTables() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Overrides Function ShouldSerializeRelations() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Overrides Sub ReadXmlSerializable(ByVal reader As Global.System.Xml.XmlReader)
        If (Me.DetermineSchemaSerializationMode(reader) = Global.System.Data.SchemaSerializationMode.IncludeSchema) Then
            Me.Reset
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
            ds.ReadXml(reader)
            If (Not (ds.Tables("Section")) Is Nothing) Then
                MyBase.Tables.Add(New SectionDataTable(ds.Tables("Section")))
            End If
            If (Not (ds.Tables("SectionString")) Is Nothing) Then
                MyBase.Tables.Add(New SectionStringDataTable(ds.Tables("SectionString")))
            End If
            If (Not (ds.Tables("Language")) Is Nothing) Then
                MyBase.Tables.Add(New LanguageDataTable(ds.Tables("Language")))
            End If
            If (Not (ds.Tables("StringValue")) Is Nothing) Then
                MyBase.Tables.Add(New StringValueDataTable(ds.Tables("StringValue")))
            End If
            If (Not (ds.Tables("ControlCaption")) Is Nothing) Then
                MyBase.Tables.Add(New ControlCaptionDataTable(ds.Tables("ControlCaption")))
            End If
            If (Not (ds.Tables("ControlTooltip")) Is Nothing) Then
                MyBase.Tables.Add(New ControlTooltipDataTable(ds.Tables("ControlTooltip")))
            End If
            If (Not (ds.Tables("FormCaption")) Is Nothing) Then
                MyBase.Tables.Add(New FormCaptionDataTable(ds.Tables("FormCaption")))
            End If
            If (Not (ds.Tables("Form")) Is Nothing) Then
                MyBase.Tables.Add(New FormDataTable(ds.Tables("Form")))
            End If
            If (Not (ds.Tables("FormControl")) Is Nothing) Then
                MyBase.Tables.Add(New FormControlDataTable(ds.Tables("FormControl")))
            End If
            Me.DataSetName = ds.DataSetName
            Me.Prefix = ds.Prefix
            Me.Namespace = ds.Namespace
            Me.Locale = ds.Locale
            Me.CaseSensitive = ds.CaseSensitive
            Me.EnforceConstraints = ds.EnforceConstraints
            Me.Merge(ds, false, Global.System.Data.MissingSchemaAction.Add)
            Me.InitVars
        Else
            Me.ReadXml(reader)
            Me.InitVars
        End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Overrides Function GetSchemaSerializable() As Global.System.Xml.Schema.XmlSchema
        Dim stream As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
        Me.WriteXmlSchema(New Global.System.Xml.XmlTextWriter(stream, Nothing))
        stream.Position = 0
        Return Global.System.Xml.Schema.XmlSchema.Read(New Global.System.Xml.XmlTextReader(stream), Nothing)
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Friend Overloads Sub InitVars()
        Me.InitVars(true)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Friend Overloads Sub InitVars(ByVal initTable As Boolean)
        Me.tableSection = CType(MyBase.Tables("Section"),SectionDataTable)
        If (initTable = true) Then
            If (Not (Me.tableSection) Is Nothing) Then
                Me.tableSection.InitVars
            End If
        End If
        Me.tableSectionString = CType(MyBase.Tables("SectionString"),SectionStringDataTable)
        If (initTable = true) Then
            If (Not (Me.tableSectionString) Is Nothing) Then
                Me.tableSectionString.InitVars
            End If
        End If
        Me.tableLanguage = CType(MyBase.Tables("Language"),LanguageDataTable)
        If (initTable = true) Then
            If (Not (Me.tableLanguage) Is Nothing) Then
                Me.tableLanguage.InitVars
            End If
        End If
        Me.tableStringValue = CType(MyBase.Tables("StringValue"),StringValueDataTable)
        If (initTable = true) Then
            If (Not (Me.tableStringValue) Is Nothing) Then
                Me.tableStringValue.InitVars
            End If
        End If
        Me.tableControlCaption = CType(MyBase.Tables("ControlCaption"),ControlCaptionDataTable)
        If (initTable = true) Then
            If (Not (Me.tableControlCaption) Is Nothing) Then
                Me.tableControlCaption.InitVars
            End If
        End If
        Me.tableControlTooltip = CType(MyBase.Tables("ControlTooltip"),ControlTooltipDataTable)
        If (initTable = true) Then
            If (Not (Me.tableControlTooltip) Is Nothing) Then
                Me.tableControlTooltip.InitVars
            End If
        End If
        Me.tableFormCaption = CType(MyBase.Tables("FormCaption"),FormCaptionDataTable)
        If (initTable = true) Then
            If (Not (Me.tableFormCaption) Is Nothing) Then
                Me.tableFormCaption.InitVars
            End If
        End If
        Me.tableForm = CType(MyBase.Tables("Form"),FormDataTable)
        If (initTable = true) Then
            If (Not (Me.tableForm) Is Nothing) Then
                Me.tableForm.InitVars
            End If
        End If
        Me.tableFormControl = CType(MyBase.Tables("FormControl"),FormControlDataTable)
        If (initTable = true) Then
            If (Not (Me.tableFormControl) Is Nothing) Then
                Me.tableFormControl.InitVars
            End If
        End If
        Me.relationSection_String = Me.Relations("Section_String")
        Me.relationLanguage_Value = Me.Relations("Language_Value")
        Me.relationString_Value = Me.Relations("String_Value")
        Me.relationLanguage_Caption = Me.Relations("Language_Caption")
        Me.relationControl_Caption = Me.Relations("Control_Caption")
        Me.relationLanguage_ToolTip = Me.Relations("Language_ToolTip")
        Me.relationControl_ToolTip = Me.Relations("Control_ToolTip")
        Me.relationLanguage_FormCaption = Me.Relations("Language_FormCaption")
        Me.relationForm_FormCaption = Me.Relations("Form_FormCaption")
        Me.relationForm_Control = Me.Relations("Form_Control")
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Sub InitClass()
        Me.DataSetName = "ResourceDataset"
        Me.Prefix = ""
        Me.Namespace = "http://www.solbelia.com/ResourceDataset.xsd"
        Me.EnforceConstraints = true
        Me.SchemaSerializationMode = Global.System.Data.SchemaSerializationMode.ExcludeSchema
        Me.tableSection = New SectionDataTable()
        MyBase.Tables.Add(Me.tableSection)
        Me.tableSectionString = New SectionStringDataTable()
        MyBase.Tables.Add(Me.tableSectionString)
        Me.tableLanguage = New LanguageDataTable()
        MyBase.Tables.Add(Me.tableLanguage)
        Me.tableStringValue = New StringValueDataTable()
        MyBase.Tables.Add(Me.tableStringValue)
        Me.tableControlCaption = New ControlCaptionDataTable()
        MyBase.Tables.Add(Me.tableControlCaption)
        Me.tableControlTooltip = New ControlTooltipDataTable()
        MyBase.Tables.Add(Me.tableControlTooltip)
        Me.tableFormCaption = New FormCaptionDataTable()
        MyBase.Tables.Add(Me.tableFormCaption)
        Me.tableForm = New FormDataTable()
        MyBase.Tables.Add(Me.tableForm)
        Me.tableFormControl = New FormControlDataTable()
        MyBase.Tables.Add(Me.tableFormControl)
        Dim fkc As Global.System.Data.ForeignKeyConstraint
        fkc = New Global.System.Data.ForeignKeyConstraint("Section_String", New Global.System.Data.DataColumn() {Me.tableSection.IDColumn}, New Global.System.Data.DataColumn() {Me.tableSectionString.SectionIDColumn})
        Me.tableSectionString.Constraints.Add(fkc)
        fkc.AcceptRejectRule = Global.System.Data.AcceptRejectRule.None
        fkc.DeleteRule = Global.System.Data.Rule.Cascade
        fkc.UpdateRule = Global.System.Data.Rule.Cascade
        fkc = New Global.System.Data.ForeignKeyConstraint("Language_Value", New Global.System.Data.DataColumn() {Me.tableLanguage.IDColumn}, New Global.System.Data.DataColumn() {Me.tableStringValue.LanguageIDColumn})
        Me.tableStringValue.Constraints.Add(fkc)
        fkc.AcceptRejectRule = Global.System.Data.AcceptRejectRule.None
        fkc.DeleteRule = Global.System.Data.Rule.Cascade
        fkc.UpdateRule = Global.System.Data.Rule.Cascade
        fkc = New Global.System.Data.ForeignKeyConstraint("String_Value", New Global.System.Data.DataColumn() {Me.tableSectionString.IDColumn}, New Global.System.Data.DataColumn() {Me.tableStringValue.StringIDColumn})
        Me.tableStringValue.Constraints.Add(fkc)
        fkc.AcceptRejectRule = Global.System.Data.AcceptRejectRule.None
        fkc.DeleteRule = Global.System.Data.Rule.Cascade
        fkc.UpdateRule = Global.System.Data.Rule.Cascade
        fkc = New Global.System.Data.ForeignKeyConstraint("Language_Caption", New Global.System.Data.DataColumn() {Me.tableLanguage.IDColumn}, New Global.System.Data.DataColumn() {Me.tableControlCaption.LanguageIDColumn})
        Me.tableControlCaption.Constraints.Add(fkc)
        fkc.AcceptRejectRule = Global.System.Data.AcceptRejectRule.None
        fkc.DeleteRule = Global.System.Data.Rule.Cascade
        fkc.UpdateRule = Global.System.Data.Rule.Cascade
        fkc = New Global.System.Data.ForeignKeyConstraint("Control_Caption", New Global.System.Data.DataColumn() {Me.tableFormControl.IDColumn}, New Global.System.Data.DataColumn() {Me.tableControlCaption.ControlIDColumn})
        Me.tableControlCaption.Constraints.Add(fkc)
        fkc.AcceptRejectRule = Global.System.Data.AcceptRejectRule.None
        fkc.DeleteRule = Global.System.Data.Rule.Cascade
        fkc.UpdateRule = Global.System.Data.Rule.Cascade
        fkc = New Global.System.Data.ForeignKeyConstraint("Language_ToolTip", New Global.System.Data.DataColumn() {Me.tableLanguage.IDColumn}, New Global.System.Data.DataColumn() {Me.tableControlTooltip.LanguageIDColumn})
        Me.tableControlTooltip.Constraints.Add(fkc)
        fkc.AcceptRejectRule = Global.System.Data.AcceptRejectRule.None
        fkc.DeleteRule = Global.System.Data.Rule.Cascade
        fkc.UpdateRule = Global.System.Data.Rule.Cascade
        fkc = New Global.System.Data.ForeignKeyConstraint("Control_ToolTip", New Global.System.Data.DataColumn() {Me.tableFormControl.IDColumn}, New Global.System.Data.DataColumn() {Me.tableControlTooltip.ControlIDColumn})
        Me.tableControlTooltip.Constraints.Add(fkc)
        fkc.AcceptRejectRule = Global.System.Data.AcceptRejectRule.None
        fkc.DeleteRule = Global.System.Data.Rule.Cascade
        fkc.UpdateRule = Global.System.Data.Rule.Cascade
        fkc = New Global.System.Data.ForeignKeyConstraint("Language_FormCaption", New Global.System.Data.DataColumn() {Me.tableLanguage.IDColumn}, New Global.System.Data.DataColumn() {Me.tableFormCaption.LanguageIDColumn})
        Me.tableFormCaption.Constraints.Add(fkc)
        fkc.AcceptRejectRule = Global.System.Data.AcceptRejectRule.None
        fkc.DeleteRule = Global.System.Data.Rule.Cascade
        fkc.UpdateRule = Global.System.Data.Rule.Cascade
        fkc = New Global.System.Data.ForeignKeyConstraint("Form_FormCaption", New Global.System.Data.DataColumn() {Me.tableForm.IDColumn}, New Global.System.Data.DataColumn() {Me.tableFormCaption.FormIDColumn})
        Me.tableFormCaption.Constraints.Add(fkc)
        fkc.AcceptRejectRule = Global.System.Data.AcceptRejectRule.None
        fkc.DeleteRule = Global.System.Data.Rule.Cascade
        fkc.UpdateRule = Global.System.Data.Rule.Cascade
        fkc = New Global.System.Data.ForeignKeyConstraint("Form_Control", New Global.System.Data.DataColumn() {Me.tableForm.IDColumn}, New Global.System.Data.DataColumn() {Me.tableFormControl.FormIDColumn})
        Me.tableFormControl.Constraints.Add(fkc)
        fkc.AcceptRejectRule = Global.System.Data.AcceptRejectRule.None
        fkc.DeleteRule = Global.System.Data.Rule.Cascade
        fkc.UpdateRule = Global.System.Data.Rule.Cascade
        Me.relationSection_String = New Global.System.Data.DataRelation("Section_String", New Global.System.Data.DataColumn() {Me.tableSection.IDColumn}, New Global.System.Data.DataColumn() {Me.tableSectionString.SectionIDColumn}, false)
        Me.relationSection_String.Nested = true
        Me.Relations.Add(Me.relationSection_String)
        Me.relationLanguage_Value = New Global.System.Data.DataRelation("Language_Value", New Global.System.Data.DataColumn() {Me.tableLanguage.IDColumn}, New Global.System.Data.DataColumn() {Me.tableStringValue.LanguageIDColumn}, false)
        Me.relationLanguage_Value.Nested = true
        Me.Relations.Add(Me.relationLanguage_Value)
        Me.relationString_Value = New Global.System.Data.DataRelation("String_Value", New Global.System.Data.DataColumn() {Me.tableSectionString.IDColumn}, New Global.System.Data.DataColumn() {Me.tableStringValue.StringIDColumn}, false)
        Me.Relations.Add(Me.relationString_Value)
        Me.relationLanguage_Caption = New Global.System.Data.DataRelation("Language_Caption", New Global.System.Data.DataColumn() {Me.tableLanguage.IDColumn}, New Global.System.Data.DataColumn() {Me.tableControlCaption.LanguageIDColumn}, false)
        Me.relationLanguage_Caption.Nested = true
        Me.Relations.Add(Me.relationLanguage_Caption)
        Me.relationControl_Caption = New Global.System.Data.DataRelation("Control_Caption", New Global.System.Data.DataColumn() {Me.tableFormControl.IDColumn}, New Global.System.Data.DataColumn() {Me.tableControlCaption.ControlIDColumn}, false)
        Me.Relations.Add(Me.relationControl_Caption)
        Me.relationLanguage_ToolTip = New Global.System.Data.DataRelation("Language_ToolTip", New Global.System.Data.DataColumn() {Me.tableLanguage.IDColumn}, New Global.System.Data.DataColumn() {Me.tableControlTooltip.LanguageIDColumn}, false)
        Me.relationLanguage_ToolTip.Nested = true
        Me.Relations.Add(Me.relationLanguage_ToolTip)
        Me.relationControl_ToolTip = New Global.System.Data.DataRelation("Control_ToolTip", New Global.System.Data.DataColumn() {Me.tableFormControl.IDColumn}, New Global.System.Data.DataColumn() {Me.tableControlTooltip.ControlIDColumn}, false)
        Me.Relations.Add(Me.relationControl_ToolTip)
        Me.relationLanguage_FormCaption = New Global.System.Data.DataRelation("Language_FormCaption", New Global.System.Data.DataColumn() {Me.tableLanguage.IDColumn}, New Global.System.Data.DataColumn() {Me.tableFormCaption.LanguageIDColumn}, false)
        Me.relationLanguage_FormCaption.Nested = true
        Me.Relations.Add(Me.relationLanguage_FormCaption)
        Me.relationForm_FormCaption = New Global.System.Data.DataRelation("Form_FormCaption", New Global.System.Data.DataColumn() {Me.tableForm.IDColumn}, New Global.System.Data.DataColumn() {Me.tableFormCaption.FormIDColumn}, false)
        Me.Relations.Add(Me.relationForm_FormCaption)
        Me.relationForm_Control = New Global.System.Data.DataRelation("Form_Control", New Global.System.Data.DataColumn() {Me.tableForm.IDColumn}, New Global.System.Data.DataColumn() {Me.tableFormControl.FormIDColumn}, false)
        Me.relationForm_Control.Nested = true
        Me.Relations.Add(Me.relationForm_Control)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeSection() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeSectionString() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeLanguage() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeStringValue() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeControlCaption() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeControlTooltip() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeFormCaption() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeForm() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeFormControl() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Sub SchemaChanged(ByVal sender As Object, ByVal e As Global.System.ComponentModel.CollectionChangeEventArgs)
        If (e.Action = Global.System.ComponentModel.CollectionChangeAction.Remove) Then
            Me.InitVars
        End If
    End Sub
    
End Class

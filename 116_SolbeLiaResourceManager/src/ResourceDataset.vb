' Defines typed ADO.NET tables for a resource dataset: a Language table (ID, Name, LocalName), a
' StringValue table (ID, StringID, LanguageID, Value) that points at a section-string row and a
' language row, and the XML schema provider for the SectionString table. Each table builds its
' columns and constraints in InitClass when created fresh. When its columns come from cloning or
' deserialization instead, InitVars rebinds the cached column fields by name. Base row events are
' re-raised as typed events. The shared GetTypedTableSchema methods give XML serialization a
' complex type with wildcard content and two fixed attributes, and they add the dataset's schema
' to the caller's schema set only when no byte-identical copy is already there.
Option Strict Off
Option Explicit On

Partial Public Class ResourceDataset
    Inherits Global.System.Data.DataSet
    
    Partial Public Class SectionStringDataTable
        Inherits Global.System.Data.TypedTableBase(Of SectionStringRow)
        
        ''' <summary>
        ''' Builds the schema type XML serialization uses for this table and registers the whole
        ''' dataset's schema in xs as a side effect. The same type object is returned whether or not
        ''' the schema was added.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Shared Function GetTypedTableSchema(ByVal xs As Global.System.Xml.Schema.XmlSchemaSet) As Global.System.Xml.Schema.XmlSchemaComplexType
            Dim type As Global.System.Xml.Schema.XmlSchemaComplexType = New Global.System.Xml.Schema.XmlSchemaComplexType
            Dim sequence As Global.System.Xml.Schema.XmlSchemaSequence = New Global.System.Xml.Schema.XmlSchemaSequence
            Dim ds As ResourceDataset = New ResourceDataset
            Dim any1 As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny
            ' The first wildcard admits zero to unbounded elements from the XML Schema namespace,
            ' so an inline schema may come before the data.
            any1.Namespace = "http://www.w3.org/2001/XMLSchema"
            any1.MinOccurs = New Decimal(0)
            any1.MaxOccurs = Decimal.MaxValue
            any1.ProcessContents = Global.System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any1)
            Dim any2 As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny
            ' The second wildcard requires one element from the diffgram namespace, where the
            ' table's rows are carried. MaxOccurs is left at its default of 1.
            any2.Namespace = "urn:schemas-microsoft-com:xml-diffgram-v1"
            any2.MinOccurs = New Decimal(1)
            any2.ProcessContents = Global.System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any2)
            ' These fixed attributes let a reader tell which dataset namespace and which typed
            ' table class the content belongs to.
            Dim attribute1 As Global.System.Xml.Schema.XmlSchemaAttribute = New Global.System.Xml.Schema.XmlSchemaAttribute
            attribute1.Name = "namespace"
            attribute1.FixedValue = ds.Namespace
            type.Attributes.Add(attribute1)
            Dim attribute2 As Global.System.Xml.Schema.XmlSchemaAttribute = New Global.System.Xml.Schema.XmlSchemaAttribute
            attribute2.Name = "tableTypeName"
            attribute2.FixedValue = "SectionStringDataTable"
            type.Attributes.Add(attribute2)
            type.Particle = sequence
            ' A fresh ResourceDataset supplies the schema, so its TargetNamespace is the dataset's
            ' namespace, the same value fixed on attribute1.
            Dim dsSchema As Global.System.Xml.Schema.XmlSchema = ds.GetSchemaSerializable
            ' Duplicate check: the comparison only runs when xs already holds schemas under this
            ' namespace. Otherwise the schema is added directly below.
            If xs.Contains(dsSchema.TargetNamespace) Then
                Dim s1 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream
                Dim s2 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream
                Try 
                    Dim schema As Global.System.Xml.Schema.XmlSchema = Nothing
                    ' s1 holds the serialized candidate once. s2 is reused for each existing
                    ' schema, and SetLength(0) empties it before every write.
                    dsSchema.Write(s1)
                    Dim schemas As Global.System.Collections.IEnumerator = xs.Schemas(dsSchema.TargetNamespace).GetEnumerator
                    Do While schemas.MoveNext
                        schema = CType(schemas.Current,Global.System.Xml.Schema.XmlSchema)
                        s2.SetLength(0)
                        schema.Write(s2)
                        ' Comparing lengths is a cheap filter. Streams of different length are
                        ' skipped without reading any bytes.
                        If (s1.Length = s2.Length) Then
                            s1.Position = 0
                            s2.Position = 0
                            
                            ' Both streams advance one byte per test, because each ReadByte moves
                            ' its position. The loop stops at the end of s1 or when a pair of
                            ' bytes differs. For example, with 3-byte streams that match
                            ' throughout, s1 ends at Position 3 = Length. With a mismatch at the
                            ' first byte, it stops at Position 1.
                            Do While ((s1.Position <> s1.Length)  _
                                        AndAlso (s1.ReadByte = s2.ReadByte))
                                
                                
                            Loop
                            ' An identical schema is already registered, so the method returns
                            ' without adding dsSchema again.
                            If (s1.Position = s1.Length) Then
                                Return type
                            End If
                        End If
                        
                    Loop
                Finally
                    ' The Finally block closes both streams on every exit, including the early
                    ' Return from inside the loop.
                    If (Not (s1) Is Nothing) Then
                        s1.Close
                    End If
                    If (Not (s2) Is Nothing) Then
                        s2.Close
                    End If
                End Try
            End If
            ' This point is reached when the namespace is absent from xs or when no existing
            ' schema matched byte for byte.
            xs.Add(dsSchema)
            Return type
        End Function
    End Class
    
    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0"),  _
     Global.System.Serializable(),  _
     Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")>  _
    Public Class LanguageDataTable
        Inherits Global.System.Data.TypedTableBase(Of LanguageRow)
        
        ''' <summary>
        ''' Cached column references. InitClass sets them for a table built fresh; InitVars sets
        ''' them when the columns already exist. The typed column properties return these fields.
        ''' </summary>
        Private columnID As Global.System.Data.DataColumn
        
        Private columnName As Global.System.Data.DataColumn
        
        Private columnLocalName As Global.System.Data.DataColumn
        
        ''' <summary>
        ''' The name is set first. BeginInit and EndInit bracket InitClass, so initialization
        ''' finishes only after the columns and constraints are in place.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New()
            MyBase.New
            Me.TableName = "Language"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub
        
        ''' <summary>
        ''' Copies table-level settings from an existing table without creating columns. The table
        ''' must belong to a DataSet, because its DataSet properties are read. CaseSensitive, Locale
        ''' and Namespace are copied only when they differ from the owning dataset's, so matching
        ''' values keep being inherited.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            ' Locales are compared through their string form, that is, by culture name.
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            If (table.Namespace <> table.DataSet.Namespace) Then
                Me.Namespace = table.Namespace
            End If
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub
        
        ''' <summary>
        ''' The base constructor restores the columns from serialized data, so InitVars binds the
        ''' fields to them by name instead of running InitClass.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property IDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnID
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property NameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnName
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property LocalNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLocalName
            End Get
        End Property
        
        ''' <summary>
        ''' Counts every entry in Rows, which includes rows marked deleted but not yet accepted.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property
        
        ''' <summary>
        ''' Casts the row at a zero-based position. An out-of-range index throws from the Rows
        ''' collection.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Default ReadOnly Property Item(ByVal index As Integer) As LanguageRow
            Get
                Return CType(Me.Rows(index),LanguageRow)
            End Get
        End Property
        
        ''' <summary>
        ''' These typed events are raised by the On... overrides below, after the base handlers run.
        ''' </summary>
        Public Event LanguageRowChanging As LanguageRowChangeEventHandler
        
        Public Event LanguageRowChanged As LanguageRowChangeEventHandler
        
        Public Event LanguageRowDeleting As LanguageRowChangeEventHandler
        
        Public Event LanguageRowDeleted As LanguageRowChangeEventHandler
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overloads Sub AddLanguageRow(ByVal row As LanguageRow)
            Me.Rows.Add(row)
        End Sub
        
        ''' <summary>
        ''' The ID slot is left Nothing so the auto-increment column fills it. Name must be non-null
        ''' and unique because of InitClass. For example, adding the same Name twice makes the
        ''' second Rows.Add throw.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overloads Function AddLanguageRow(ByVal Name As String, ByVal LocalName As String) As LanguageRow
            Dim rowLanguageRow As LanguageRow = CType(Me.NewRow,LanguageRow)
            Dim columnValuesArray() As Object = New Object() {Nothing, Name, LocalName}
            rowLanguageRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowLanguageRow)
            Return rowLanguageRow
        End Function
        
        ''' <summary>
        ''' Find searches the primary key, which Constraint1 makes ID. It returns Nothing when no
        ''' row has that ID.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function FindByID(ByVal ID As Integer) As LanguageRow
            Return CType(Me.Rows.Find(New Object() {ID}),LanguageRow)
        End Function
        
        ''' <summary>
        ''' InitVars points the clone's cached fields at the clone's own columns, looked up by name,
        ''' so its typed accessors do not refer to this table's columns.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As LanguageDataTable = CType(MyBase.Clone,LanguageDataTable)
            cln.InitVars
            Return cln
        End Function
        
        ''' <summary>
        ''' Base-class operations such as Clone call this to get an empty table of the same typed
        ''' class.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New LanguageDataTable
        End Function
        
        ''' <summary>
        ''' The lookups depend on the exact names given in InitClass. A missing name leaves the
        ''' matching field Nothing.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub InitVars()
            Me.columnID = MyBase.Columns("ID")
            Me.columnName = MyBase.Columns("Name")
            Me.columnLocalName = MyBase.Columns("LocalName")
        End Sub
        
        ''' <summary>
        ''' The column order ID, Name, LocalName matters, because AddLanguageRow fills ItemArray by
        ''' position.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Private Sub InitClass()
            Me.columnID = New Global.System.Data.DataColumn("ID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnID)
            Me.columnName = New Global.System.Data.DataColumn("Name", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnName)
            Me.columnLocalName = New Global.System.Data.DataColumn("LocalName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLocalName)
            ' Constraint1 is the primary key on ID, since its last argument is true. Constraint2
            ' is a non-primary unique constraint on Name.
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnID}, true))
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint2", New Global.System.Data.DataColumn() {Me.columnName}, false))
            ' The default seed 0 and step 1 apply, so rows added in order get IDs 0, 1, 2 and so
            ' on.
            Me.columnID.AutoIncrement = true
            Me.columnID.AllowDBNull = false
            Me.columnID.Unique = true
            Me.columnName.AllowDBNull = false
            Me.columnName.Unique = true
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function NewLanguageRow() As LanguageRow
            Return CType(Me.NewRow,LanguageRow)
        End Function
        
        ''' <summary>
        ''' NewRow goes through here, so every row in this table is a LanguageRow. That is what lets
        ''' the casts in Item, FindByID and the event overrides succeed.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New LanguageRow(builder)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(LanguageRow)
        End Function
        
        ''' <summary>
        ''' Base processing runs first. The typed event is raised only when it has subscribers, with
        ''' the row cast to LanguageRow.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            If (Not (Me.LanguageRowChangedEvent) Is Nothing) Then
                RaiseEvent LanguageRowChanged(Me, New LanguageRowChangeEvent(CType(e.Row,LanguageRow), e.Action))
            End If
        End Sub
        
        ''' <summary>
        ''' This runs before the change is committed, so Changing handlers see the row before the
        ''' action completes.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            If (Not (Me.LanguageRowChangingEvent) Is Nothing) Then
                RaiseEvent LanguageRowChanging(Me, New LanguageRowChangeEvent(CType(e.Row,LanguageRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            If (Not (Me.LanguageRowDeletedEvent) Is Nothing) Then
                RaiseEvent LanguageRowDeleted(Me, New LanguageRowChangeEvent(CType(e.Row,LanguageRow), e.Action))
            End If
        End Sub
        
        ''' <summary>
        ''' This runs before the deletion completes, so handlers can still read the row's current
        ''' values.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            If (Not (Me.LanguageRowDeletingEvent) Is Nothing) Then
                RaiseEvent LanguageRowDeleting(Me, New LanguageRowChangeEvent(CType(e.Row,LanguageRow), e.Action))
            End If
        End Sub
        
        ''' <summary>
        ''' Rows.Remove takes the row out of the collection at once. Unlike marking it deleted, this
        ''' leaves no pending change to accept or reject.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub RemoveLanguageRow(ByVal row As LanguageRow)
            Me.Rows.Remove(row)
        End Sub
        
        ''' <summary>
        ''' The logic is the same as the SectionString schema provider. Only the fixed tableTypeName
        ''' value differs.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Shared Function GetTypedTableSchema(ByVal xs As Global.System.Xml.Schema.XmlSchemaSet) As Global.System.Xml.Schema.XmlSchemaComplexType
            Dim type As Global.System.Xml.Schema.XmlSchemaComplexType = New Global.System.Xml.Schema.XmlSchemaComplexType
            Dim sequence As Global.System.Xml.Schema.XmlSchemaSequence = New Global.System.Xml.Schema.XmlSchemaSequence
            Dim ds As ResourceDataset = New ResourceDataset
            Dim any1 As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny
            any1.Namespace = "http://www.w3.org/2001/XMLSchema"
            any1.MinOccurs = New Decimal(0)
            any1.MaxOccurs = Decimal.MaxValue
            any1.ProcessContents = Global.System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any1)
            Dim any2 As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny
            any2.Namespace = "urn:schemas-microsoft-com:xml-diffgram-v1"
            any2.MinOccurs = New Decimal(1)
            any2.ProcessContents = Global.System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any2)
            Dim attribute1 As Global.System.Xml.Schema.XmlSchemaAttribute = New Global.System.Xml.Schema.XmlSchemaAttribute
            attribute1.Name = "namespace"
            attribute1.FixedValue = ds.Namespace
            type.Attributes.Add(attribute1)
            Dim attribute2 As Global.System.Xml.Schema.XmlSchemaAttribute = New Global.System.Xml.Schema.XmlSchemaAttribute
            attribute2.Name = "tableTypeName"
            ' Identifies this typed table class to a reader of the schema.
            attribute2.FixedValue = "LanguageDataTable"
            type.Attributes.Add(attribute2)
            type.Particle = sequence
            Dim dsSchema As Global.System.Xml.Schema.XmlSchema = ds.GetSchemaSerializable
            If xs.Contains(dsSchema.TargetNamespace) Then
                Dim s1 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream
                Dim s2 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream
                Try 
                    Dim schema As Global.System.Xml.Schema.XmlSchema = Nothing
                    dsSchema.Write(s1)
                    Dim schemas As Global.System.Collections.IEnumerator = xs.Schemas(dsSchema.TargetNamespace).GetEnumerator
                    Do While schemas.MoveNext
                        schema = CType(schemas.Current,Global.System.Xml.Schema.XmlSchema)
                        s2.SetLength(0)
                        schema.Write(s2)
                        If (s1.Length = s2.Length) Then
                            s1.Position = 0
                            s2.Position = 0
                            
                            Do While ((s1.Position <> s1.Length)  _
                                        AndAlso (s1.ReadByte = s2.ReadByte))
                                
                                
                            Loop
                            If (s1.Position = s1.Length) Then
                                Return type
                            End If
                        End If
                        
                    Loop
                Finally
                    If (Not (s1) Is Nothing) Then
                        s1.Close
                    End If
                    If (Not (s2) Is Nothing) Then
                        s2.Close
                    End If
                End Try
            End If
            xs.Add(dsSchema)
            Return type
        End Function
    End Class
    
    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0"),  _
     Global.System.Serializable(),  _
     Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")>  _
    Partial Public Class StringValueDataTable
        Inherits Global.System.Data.TypedTableBase(Of StringValueRow)
        
        ''' <summary>
        ''' Cached column references, filled by InitClass or InitVars in the same way as in the
        ''' Language table.
        ''' </summary>
        Private columnID As Global.System.Data.DataColumn
        
        Private columnStringID As Global.System.Data.DataColumn
        
        Private columnLanguageID As Global.System.Data.DataColumn
        
        Private columnValue As Global.System.Data.DataColumn
        
        ''' <summary>
        ''' Sets the table name before InitClass adds the columns, between BeginInit and EndInit.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New()
            MyBase.New
            Me.TableName = "StringValue"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub
        
        ''' <summary>
        ''' Copies only table-level settings that differ from the source's dataset. The source table
        ''' must belong to a DataSet.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            If (table.Namespace <> table.DataSet.Namespace) Then
                Me.Namespace = table.Namespace
            End If
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub
        
        ''' <summary>
        ''' The columns come from the serialized data, so the fields are bound by name through
        ''' InitVars.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property IDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnID
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property StringIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnStringID
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property LanguageIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLanguageID
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property ValueColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnValue
            End Get
        End Property
        
        ''' <summary>
        ''' Includes rows marked deleted but not yet accepted, because it reads Rows.Count.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Default ReadOnly Property Item(ByVal index As Integer) As StringValueRow
            Get
                Return CType(Me.Rows(index),StringValueRow)
            End Get
        End Property
        
        Public Event StringValueRowChanging As StringValueRowChangeEventHandler
        
        Public Event StringValueRowChanged As StringValueRowChangeEventHandler
        
        Public Event StringValueRowDeleting As StringValueRowChangeEventHandler
        
        Public Event StringValueRowDeleted As StringValueRowChangeEventHandler
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overloads Sub AddStringValueRow(ByVal row As StringValueRow)
            Me.Rows.Add(row)
        End Sub
        
        ''' <summary>
        ''' The foreign key values come from column 0 of each parent row. For a Language parent that
        ''' column is ID, so a parent with ID 2 gives LanguageID 2. If either parent is Nothing, its
        ''' slot stays Nothing, and the row cannot be added because StringID and LanguageID disallow
        ''' nulls.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overloads Function AddStringValueRow(ByVal parentSectionStringRowByString_Value As SectionStringRow, ByVal parentLanguageRowByLanguage_Value As LanguageRow, ByVal Value As String) As StringValueRow
            Dim rowStringValueRow As StringValueRow = CType(Me.NewRow,StringValueRow)
            ' The positions follow InitClass: ID (filled by auto-increment), StringID, LanguageID,
            ' Value.
            Dim columnValuesArray() As Object = New Object() {Nothing, Nothing, Nothing, Value}
            If (Not (parentSectionStringRowByString_Value) Is Nothing) Then
                columnValuesArray(1) = parentSectionStringRowByString_Value(0)
            End If
            If (Not (parentLanguageRowByLanguage_Value) Is Nothing) Then
                columnValuesArray(2) = parentLanguageRowByLanguage_Value(0)
            End If
            rowStringValueRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowStringValueRow)
            Return rowStringValueRow
        End Function
        
        ''' <summary>
        ''' Searches the primary key set on ID by Constraint1 and returns Nothing when no row has
        ''' that ID.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function FindByID(ByVal ID As Integer) As StringValueRow
            Return CType(Me.Rows.Find(New Object() {ID}),StringValueRow)
        End Function
        
        ''' <summary>
        ''' The clone's cached column fields are rebound to its own columns by name.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As StringValueDataTable = CType(MyBase.Clone,StringValueDataTable)
            cln.InitVars
            Return cln
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New StringValueDataTable
        End Function
        
        ''' <summary>
        ''' Names must match those given in InitClass, or the matching field stays Nothing.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub InitVars()
            Me.columnID = MyBase.Columns("ID")
            Me.columnStringID = MyBase.Columns("StringID")
            Me.columnLanguageID = MyBase.Columns("LanguageID")
            Me.columnValue = MyBase.Columns("Value")
        End Sub
        
        ''' <summary>
        ''' Only ID carries a unique constraint here. StringID and LanguageID are required, but this
        ''' table places no uniqueness rule on them, so the same pair may appear in more than one
        ''' row.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Private Sub InitClass()
            Me.columnID = New Global.System.Data.DataColumn("ID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnID)
            Me.columnStringID = New Global.System.Data.DataColumn("StringID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnStringID)
            Me.columnLanguageID = New Global.System.Data.DataColumn("LanguageID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLanguageID)
            Me.columnValue = New Global.System.Data.DataColumn("Value", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnValue)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnID}, true))
            ' IDs start at 0 and rise by 1 for each added row, using the default seed and step.
            Me.columnID.AutoIncrement = true
            Me.columnID.AllowDBNull = false
            Me.columnID.Unique = true
            ' Value may be null, but both key columns must be set before Rows.Add.
            Me.columnStringID.AllowDBNull = false
            Me.columnLanguageID.AllowDBNull = false
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function NewStringValueRow() As StringValueRow
            Return CType(Me.NewRow,StringValueRow)
        End Function
        
        ''' <summary>
        ''' NewRow goes through here, so the StringValueRow casts used elsewhere in this class
        ''' succeed.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New StringValueRow(builder)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(StringValueRow)
        End Function
        
        ''' <summary>
        ''' Base processing runs first. The typed event is raised only when it has subscribers.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            If (Not (Me.StringValueRowChangedEvent) Is Nothing) Then
                RaiseEvent StringValueRowChanged(Me, New StringValueRowChangeEvent(CType(e.Row,StringValueRow), e.Action))
            End If
        End Sub
        
        ''' <summary>
        ''' Raised before the change is committed, after the base handling.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            If (Not (Me.StringValueRowChangingEvent) Is Nothing) Then
                RaiseEvent StringValueRowChanging(Me, New StringValueRowChangeEvent(CType(e.Row,StringValueRow), e.Action))
            End If
        End Sub
        
    End Class
    
End Class

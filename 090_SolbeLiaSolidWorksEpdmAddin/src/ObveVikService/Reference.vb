' Defines the data contracts that carry a profile between a web service and this client. A Profile
' holds a FullPath string and arrays of Activity, EpdmConnection and Variable objects. Each
' EpdmConnection in turn holds arrays of card button, command, hook and task definitions plus
' vault identifiers. The serializer builds these objects by calling the DataMember property
' setters and writes them back by reading the getters, while unknown elements travel in
' ExtensionData. Each DataMember setter stores into a private backing field and raises
' PropertyChanged when the reference changes; instances share no state and need no call order.
Namespace ObveVikService
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    <System.Diagnostics.DebuggerStepThroughAttribute()>  _
    <System.Runtime.Serialization.DataContractAttribute(Name:="Profile", [Namespace]:="http://schemas.datacontract.org/2004/07/SolbeLia.ObveVik.ActivityS"& _ 
        "ervice.Interfaces"),  _
     System.SerializableAttribute()>  _
    Partial Public Class Profile
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Data contract for a profile sent by the web service. The Name and Namespace in the
        ''' attribute are its identity on the wire. The namespace literal is split across two lines,
        ''' and the pieces must join exactly or service data will not match this type. The class is
        ''' Partial so that additions can live in a separate file and survive regeneration of this
        ''' generated code. DebuggerStepThrough makes the debugger step over these accessors.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets binary deserialization accept data written without this field. Every
        ''' member of these contracts may be Nothing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ActivitiesField() As Activity
        
        ''' <summary>
        ''' Each backing field is named as its property plus Field, and binary serialization stores
        ''' fields by name, so renaming one breaks previously written binary data even though the
        ''' wire contract is unchanged.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EpdmConnectionsField() As EpdmConnection
        
        ''' <summary>
        ''' Held as plain text; nothing here checks that it is a well-formed or existing path.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private FullPathField As String
        
        ''' <summary>
        ''' Each element of the array may itself be Nothing if the service sends a nil entry, so
        ''' loops over Variables need a per-item check too.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private VariablesField() As Variable
        
        ''' <summary>
        ''' Holds elements the service sent that this class has no member for, so they are kept when
        ''' the object is sent back. Browsable False hides it from property grids.
        ''' </summary>
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                ' The backing field is marked NonSerialized, so binary serialization drops the
                ' kept unknown elements; only the data contract serializer round-trips them
                ' through this property.
                Return Me.extensionDataField
            End Get
            Set
                ' The serializer assigns this while reading; setting it yourself replaces whatever
                ' unknown data was kept, and unlike the DataMember setters no PropertyChanged is
                ' raised.
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The service omitting this member leaves the array as Nothing, not empty, so callers must
        ''' check before iterating.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Activities() As Activity()
            Get
                ' Returns the stored array itself, so a caller holding it can change elements
                ' without going through the setter.
                Return Me.ActivitiesField
            End Get
            Set
                ' This compares references, not contents. Assigning an equal but separate string
                ' or array still raises PropertyChanged. Changing array elements in place raises
                ' nothing.
                If (Object.ReferenceEquals(Me.ActivitiesField, value) <> true) Then
                    ' The field is assigned before the event, so handlers reading Activities
                    ' already see the new array, and if a handler throws, the assignment stays.
                    Me.ActivitiesField = value
                    ' Example: with the field Nothing, assigning an array raises the event once,
                    ' assigning that same array again raises nothing, and assigning Nothing
                    ' afterwards raises it again.
                    Me.RaisePropertyChanged("Activities")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' No Order is given on any DataMember, so the serializer writes and expects members
        ''' alphabetically: Activities, EpdmConnections, FullPath, Variables, which matches the
        ''' field order here.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property EpdmConnections() As EpdmConnection()
            Get
                Return Me.EpdmConnectionsField
            End Get
            Set
                ' ReferenceEquals treats two Nothing values as equal, so clearing an already empty
                ' property raises no event.
                If (Object.ReferenceEquals(Me.EpdmConnectionsField, value) <> true) Then
                    Me.EpdmConnectionsField = value
                    Me.RaisePropertyChanged("EpdmConnections")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property FullPath() As String
            Get
                Return Me.FullPathField
            End Get
            Set
                ' Identical string literals are interned, so assigning "a" twice raises one event,
                ' while an equal string built at runtime, such as by concatenation, is a new
                ' reference and raises another.
                If (Object.ReferenceEquals(Me.FullPathField, value) <> true) Then
                    Me.FullPathField = value
                    Me.RaisePropertyChanged("FullPath")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Each Variable carries its own Id and Name; nothing here prevents two entries with the
        ''' same Id.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Variables() As Variable()
            Get
                Return Me.VariablesField
            End Get
            Set
                If (Object.ReferenceEquals(Me.VariablesField, value) <> true) Then
                    Me.VariablesField = value
                    Me.RaisePropertyChanged("Variables")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Handlers run on the thread that calls the setter. An object freshly built by the
        ''' serializer has no subscribers yet, so reading service data raises nothing observable.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' RaiseEvent with no subscribers does nothing, so setters call this unconditionally. The
        ''' name passed must match the property name exactly for bound UI to refresh.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' A new PropertyChangedEventArgs is allocated per change, and all handlers run one
            ' after another before the setter returns.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    <System.Diagnostics.DebuggerStepThroughAttribute()>  _
    <System.Runtime.Serialization.DataContractAttribute(Name:="Activity", [Namespace]:="http://schemas.datacontract.org/2004/07/SolbeLia.ObveVik.ActivityS"& _ 
        "ervice.Interfaces"),  _
     System.SerializableAttribute()>  _
    Partial Public Class Activity
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Activity data contract with the same rules as Profile: namespace pieces must join
        ''' exactly, all members are optional, and unknown elements are kept in ExtensionData.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Free text with no length limit applied here.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DescriptionField As String
        
        ''' <summary>
        ''' The Id is a string, not a number, so matching activities is a text comparison in which
        ''' case and whitespace matter.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IdField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private NameField As String
        
        ''' <summary>
        ''' An Activity read from the service and sent back keeps elements unknown to this contract
        ''' only through this property; a newly constructed Activity starts with it empty.
        ''' </summary>
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Change notification here, as in every setter of these contracts, fires on a new
        ''' reference, not on changed text.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Description() As String
            Get
                Return Me.DescriptionField
            End Get
            Set
                ' Setting the same string instance back, for example Description = Description,
                ' raises nothing.
                If (Object.ReferenceEquals(Me.DescriptionField, value) <> true) Then
                    Me.DescriptionField = value
                    Me.RaisePropertyChanged("Description")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Without Order, the serializer handles Activity members in the alphabetical order
        ''' Description, Id, Name.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Id() As String
            Get
                Return Me.IdField
            End Get
            Set
                If (Object.ReferenceEquals(Me.IdField, value) <> true) Then
                    Me.IdField = value
                    Me.RaisePropertyChanged("Id")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Name() As String
            Get
                Return Me.NameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.NameField, value) <> true) Then
                    Me.NameField = value
                    Me.RaisePropertyChanged("Name")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Each Activity has its own event; subscribing to a Profile does not report changes made
        ''' inside its Activity objects.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Protected, so a class derived from Activity can raise notifications for its own
        ''' properties with the same sender.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    <System.Diagnostics.DebuggerStepThroughAttribute()>  _
    <System.Runtime.Serialization.DataContractAttribute(Name:="EpdmConnection", [Namespace]:="http://schemas.datacontract.org/2004/07/SolbeLia.ObveVik.Act"& _ 
        "ivityService.Interfaces"),  _
     System.SerializableAttribute()>  _
    Partial Public Class EpdmConnection
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Vault connection data contract with the same rules as Profile. Each definition array may
        ''' be Nothing when the service leaves it out.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Replacing an array raises PropertyChanged. Editing its elements raises nothing, so bound
        ''' views will not update.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CardButtonsField() As CardButtonDefinition
        
        ''' <summary>
        ''' Member order on the wire is CardButtons, Commands, Hooks, Id, Tasks, VaultId, VaultName,
        ''' which is alphabetical because no Order is set.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CommandsField() As CommandDefinition
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private HooksField() As HookDefinition
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IdField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TasksField() As TaskDefinition
        
        ''' <summary>
        ''' VaultId and VaultName are separate strings; no check here ties the name to the id or
        ''' either to Id.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private VaultIdField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private VaultNameField As String
        
        ''' <summary>
        ''' Unknown elements of a connection are kept here, separately from those of the Profile
        ''' that holds it.
        ''' </summary>
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Nothing and an empty array differ on the wire: Nothing is written as a nil element, an
        ''' empty array as an element with no items, and each reads back as what was sent.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property CardButtons() As CardButtonDefinition()
            Get
                Return Me.CardButtonsField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CardButtonsField, value) <> true) Then
                    Me.CardButtonsField = value
                    Me.RaisePropertyChanged("CardButtons")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Commands() As CommandDefinition()
            Get
                Return Me.CommandsField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CommandsField, value) <> true) Then
                    Me.CommandsField = value
                    Me.RaisePropertyChanged("Commands")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Hooks() As HookDefinition()
            Get
                Return Me.HooksField
            End Get
            Set
                If (Object.ReferenceEquals(Me.HooksField, value) <> true) Then
                    Me.HooksField = value
                    Me.RaisePropertyChanged("Hooks")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Id() As String
            Get
                Return Me.IdField
            End Get
            Set
                If (Object.ReferenceEquals(Me.IdField, value) <> true) Then
                    Me.IdField = value
                    Me.RaisePropertyChanged("Id")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Tasks() As TaskDefinition()
            Get
                Return Me.TasksField
            End Get
            Set
                ' Replacing Tasks with a new array raises the event even when the new array holds
                ' the same definitions.
                If (Object.ReferenceEquals(Me.TasksField, value) <> true) Then
                    Me.TasksField = value
                    Me.RaisePropertyChanged("Tasks")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property VaultId() As String
            Get
                Return Me.VaultIdField
            End Get
            Set
                If (Object.ReferenceEquals(Me.VaultIdField, value) <> true) Then
                    Me.VaultIdField = value
                    Me.RaisePropertyChanged("VaultId")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property VaultName() As String
            Get
                Return Me.VaultNameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.VaultNameField, value) <> true) Then
                    Me.VaultNameField = value
                    Me.RaisePropertyChanged("VaultName")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Changes to definitions inside these arrays are not reported by this event; it fires only
        ''' when a whole array or string is replaced.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' PropertyChangedEventArgs accepts an empty or Nothing name, which binding engines
            ' treat as all properties changed, though these setters always pass a specific name.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    <System.Diagnostics.DebuggerStepThroughAttribute()>  _
    <System.Runtime.Serialization.DataContractAttribute(Name:="Variable", [Namespace]:="http://schemas.datacontract.org/2004/07/SolbeLia.ObveVik.Act"& _ 
        "ivityService.Interfaces"),  _
     System.SerializableAttribute()>  _
    Partial Public Class Variable
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Variable data contract with the same rules as Profile. Value is carried as a string like
        ''' the other members.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Variable members go on the wire as Description, Id, Name, Value, alphabetical because no
        ''' Order is set.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DescriptionField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IdField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private NameField As String
        
        ''' <summary>
        ''' Numbers, paths or flags stored in Value must be parsed by callers; here it is only text.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ValueField As String
        
        ''' <summary>
        ''' Unknown elements of a variable are kept per instance, so copying only the four known
        ''' properties into a new Variable loses them.
        ''' </summary>
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Description() As String
            Get
                Return Me.DescriptionField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DescriptionField, value) <> true) Then
                    Me.DescriptionField = value
                    Me.RaisePropertyChanged("Description")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Id() As String
            Get
                Return Me.IdField
            End Get
            Set
                If (Object.ReferenceEquals(Me.IdField, value) <> true) Then
                    Me.IdField = value
                    Me.RaisePropertyChanged("Id")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Name() As String
            Get
                Return Me.NameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.NameField, value) <> true) Then
                    Me.NameField = value
                    Me.RaisePropertyChanged("Name")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' The setter parameter is newValue rather than value because VB names are
        ''' case-insensitive, and value would match the property name Value.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Value() As String
            Get
                Return Me.ValueField
            End Get
            Set(ByVal newValue As String)
                ' A reference test like the other setters: assigning a runtime-built string equal
                ' to the current text, for example one read from a text box, still raises Value.
                If (Object.ReferenceEquals(Me.ValueField, newValue) <> true) Then
                    Me.ValueField = newValue
                    Me.RaisePropertyChanged("Value")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Independent of the Profile event, so a view bound to a Variable's Value must subscribe
        ''' to that Variable itself.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' Raised after ValueField is set, so handlers that read Value get the new text.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
End Namespace

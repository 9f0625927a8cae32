' Defines the data contracts exchanged with an activity service: card button, command, hook and
' task definitions, a command type holding a command id and a list of vault conditions, and three
' condition subtypes. DataContractSerializer reads and writes each class under the contract name
' and namespace in its attribute, so property names, types and that namespace must match the other
' side exactly. Each class keeps members it does not recognize in ExtensionData, so a round trip
' through this client can carry fields it does not know. Setters store a value and raise
' PropertyChanged only when it differs: strings, arrays and class references are compared by
' identity, Booleans and Integers by value. A condition array is polymorphic, and the known types
' declared on the base condition resolve its elements to the transition, folder or state subtypes.
Option Strict On
Option Explicit On


Namespace ObveVikService
    
    ''' <summary>
    ''' Describes one card button by id, name, description and a synchronous-run flag. DataContract
    ''' binds the class to the wire name given here. Serializable also lets field-based formatters
    ''' handle it, and DebuggerStepThrough makes the debugger step over its accessors.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="CardButtonDefinition", [Namespace]:="http://schemas.datacontract.org/2004/07/SolbeLia.ObveVik.ActivityService.Interfaces"),  _
     System.SerializableAttribute()>  _
    Public Class CardButtonDefinition
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' NonSerialized makes field-based formatters skip this bag. The data contract serializer
        ''' instead fills and reads it through the ExtensionData property.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets field-based deserialization succeed when a stream lacks this field,
        ''' which then stays Nothing. The other fields marked this way behave the same.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DescriptionField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IdField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private NameField As String
        
        ''' <summary>
        ''' A Boolean field cannot hold Nothing, so when the incoming data omits this member it
        ''' reads as False.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private RunSynchronouslyField As Boolean
        
        ''' <summary>
        ''' Browsable(False) hides this from property grids. On the next send the serializer writes
        ''' back the unknown members it stored here, so replacing or clearing this object drops
        ''' them.
        ''' </summary>
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                ' Returns whatever the serializer last stored, or Nothing if no unknown members
                ' were read.
                Return Me.extensionDataField
            End Get
            Set
                ' Unlike the data properties, this setter raises no PropertyChanged.
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Description() As String
            Get
                Return Me.DescriptionField
            End Get
            Set
                ' Strings are compared by reference, not by content. Assigning the same instance
                ' again does nothing, while an equal string held in a different instance is stored
                ' and raises the event again.
                If (Object.ReferenceEquals(Me.DescriptionField, value) <> true) Then
                    Me.DescriptionField = value
                    ' The name passed must match the property name exactly, because binding
                    ' listeners look up the changed property by this string.
                    Me.RaisePropertyChanged("Description")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Id() As String
            Get
                ' Nothing when the member was absent from the received data.
                Return Me.IdField
            End Get
            Set
                ' Same identity check as Description. No check is made here on the id's format,
                ' emptiness or uniqueness.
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
                ' Assigning Nothing over a stored name counts as a change and raises the event;
                ' assigning Nothing when already Nothing does not.
                If (Object.ReferenceEquals(Me.NameField, value) <> true) Then
                    Me.NameField = value
                    Me.RaisePropertyChanged("Name")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property RunSynchronously() As Boolean
            Get
                Return Me.RunSynchronouslyField
            End Get
            Set
                ' Booleans are compared by value, so only an actual flip between False and True
                ' raises the event.
                If (Me.RunSynchronouslyField.Equals(value) <> true) Then
                    Me.RunSynchronouslyField = value
                    Me.RaisePropertyChanged("RunSynchronously")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' The delegate is copied to a local before the null test. A handler removed on another
            ' thread between the test and the call therefore cannot leave a null to invoke.
            ' PropertyChangedEvent is the hidden field Visual Basic creates for the
            ' PropertyChanged event.
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            ' With no subscribers, setters still store the new value and this method simply does
            ' nothing.
            If (Not (propertyChanged) Is Nothing) Then
                ' Handlers run synchronously on the setter's thread after the new value is already
                ' stored, so a handler that reads the property sees the new value.
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    ''' <summary>
    ''' Describes a command. Besides the fields shared with the card button, it carries menu text,
    ''' menu flags, status bar help and a toolbar tooltip, using the same storage and change
    ''' notification pattern.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="CommandDefinition", [Namespace]:="http://schemas.datacontract.org/2004/07/SolbeLia.ObveVik.ActivityService.Interfaces"),  _
     System.SerializableAttribute()>  _
    Public Class CommandDefinition
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DescriptionField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IdField As String
        
        ''' <summary>
        ''' An integer array of any length, or Nothing when absent. The values are passed on as
        ''' received and are not checked here.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private MenuFlagsField() As Integer
        
        ''' <summary>
        ''' The menu text is stored as given; nothing in this class parses it.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private MenuStringField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private NameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private RunSynchronouslyField As Boolean
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private StatusBarHelpField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ToolbarToolTipField As String
        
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
        Public Property MenuFlags() As Integer()
            Get
                ' Returns the stored array itself, so a caller that changes its elements changes
                ' this object's data.
                Return Me.MenuFlagsField
            End Get
            Set
                ' Arrays are compared by reference. Changing elements in place raises nothing;
                ' only assigning another instance does. Example: MenuFlags(0) = 5 is silent, while
                ' MenuFlags = New Integer() {5} raises once.
                If (Object.ReferenceEquals(Me.MenuFlagsField, value) <> true) Then
                    Me.MenuFlagsField = value
                    Me.RaisePropertyChanged("MenuFlags")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property MenuString() As String
            Get
                Return Me.MenuStringField
            End Get
            Set
                ' Identity comparison as for the other strings, so an equal but separately built
                ' menu string raises again.
                If (Object.ReferenceEquals(Me.MenuStringField, value) <> true) Then
                    Me.MenuStringField = value
                    Me.RaisePropertyChanged("MenuString")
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
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property RunSynchronously() As Boolean
            Get
                Return Me.RunSynchronouslyField
            End Get
            Set
                ' Value comparison, so rewriting the current flag is silent.
                If (Me.RunSynchronouslyField.Equals(value) <> true) Then
                    Me.RunSynchronouslyField = value
                    Me.RaisePropertyChanged("RunSynchronously")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property StatusBarHelp() As String
            Get
                Return Me.StatusBarHelpField
            End Get
            Set
                If (Object.ReferenceEquals(Me.StatusBarHelpField, value) <> true) Then
                    ' The help text is stored unchanged; no length or content check happens here.
                    Me.StatusBarHelpField = value
                    Me.RaisePropertyChanged("StatusBarHelp")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ToolbarToolTip() As String
            Get
                Return Me.ToolbarToolTipField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ToolbarToolTipField, value) <> true) Then
                    ' Each property raises under its own name, so listeners can tell a tooltip
                    ' change from a status bar help change.
                    Me.ToolbarToolTipField = value
                    Me.RaisePropertyChanged("ToolbarToolTip")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    ''' <summary>
    ''' Describes a hook. Instead of menu text it carries a CommandType object, which holds the
    ''' command id and the conditions.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="HookDefinition", [Namespace]:="http://schemas.datacontract.org/2004/07/SolbeLia.ObveVik.ActivityService.Interfaces"),  _
     System.SerializableAttribute()>  _
    Public Class HookDefinition
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DescriptionField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IdField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private NameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private RunSynchronouslyField As Boolean
        
        ''' <summary>
        ''' Holds a reference to a CommandType instance, or Nothing when absent. Whoever assigned it
        ''' shares that same instance with this hook.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TypeField As CommandType
        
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
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property RunSynchronously() As Boolean
            Get
                Return Me.RunSynchronouslyField
            End Get
            Set
                If (Me.RunSynchronouslyField.Equals(value) <> true) Then
                    Me.RunSynchronouslyField = value
                    Me.RaisePropertyChanged("RunSynchronously")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Type() As CommandType
            Get
                Return Me.TypeField
            End Get
            Set
                ' CommandType is a class, so ReferenceEquals compares object identity. Changing
                ' CommandId or Conditions on the held object raises PropertyChanged on that
                ' object, not on this hook. The hook reports Type only when a different instance
                ' is assigned.
                If (Object.ReferenceEquals(Me.TypeField, value) <> true) Then
                    Me.TypeField = value
                    Me.RaisePropertyChanged("Type")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    ''' <summary>
    ''' Describes a task. It has menu text, menu flags and status bar help like CommandDefinition,
    ''' but no toolbar tooltip, and it adds HasMenuCommand.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="TaskDefinition", [Namespace]:="http://schemas.datacontract.org/2004/07/SolbeLia.ObveVik.ActivityService.Interfaces"),  _
     System.SerializableAttribute()>  _
    Public Class TaskDefinition
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DescriptionField As String
        
        ''' <summary>
        ''' Reads as False when the incoming data omits it.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private HasMenuCommandField As Boolean
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IdField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private MenuFlagsField() As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private MenuStringField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private NameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private RunSynchronouslyField As Boolean
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private StatusBarHelpField As String
        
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
        Public Property HasMenuCommand() As Boolean
            Get
                Return Me.HasMenuCommandField
            End Get
            Set
                ' Nothing in this class ties this flag to MenuString or MenuFlags, so each can be
                ' set regardless of the others.
                If (Me.HasMenuCommandField.Equals(value) <> true) Then
                    Me.HasMenuCommandField = value
                    Me.RaisePropertyChanged("HasMenuCommand")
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
        Public Property MenuFlags() As Integer()
            Get
                Return Me.MenuFlagsField
            End Get
            Set
                ' Reference comparison, as in CommandDefinition: edits to the array's elements
                ' raise nothing.
                If (Object.ReferenceEquals(Me.MenuFlagsField, value) <> true) Then
                    Me.MenuFlagsField = value
                    Me.RaisePropertyChanged("MenuFlags")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property MenuString() As String
            Get
                Return Me.MenuStringField
            End Get
            Set
                If (Object.ReferenceEquals(Me.MenuStringField, value) <> true) Then
                    Me.MenuStringField = value
                    Me.RaisePropertyChanged("MenuString")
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
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property RunSynchronously() As Boolean
            Get
                Return Me.RunSynchronouslyField
            End Get
            Set
                ' Value comparison; writing the same Boolean again raises nothing.
                If (Me.RunSynchronouslyField.Equals(value) <> true) Then
                    Me.RunSynchronouslyField = value
                    Me.RaisePropertyChanged("RunSynchronously")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property StatusBarHelp() As String
            Get
                Return Me.StatusBarHelpField
            End Get
            Set
                If (Object.ReferenceEquals(Me.StatusBarHelpField, value) <> true) Then
                    Me.StatusBarHelpField = value
                    Me.RaisePropertyChanged("StatusBarHelp")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    ''' <summary>
    ''' Pairs a command id with the vault conditions attached to it. Despite its name it is a class,
    ''' so hooks that hold it share the instance and compare it by identity.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="CommandType", [Namespace]:="http://schemas.datacontract.org/2004/07/SolbeLia.ObveVik.ActivityService.Interfaces"),  _
     System.SerializableAttribute()>  _
    Public Class CommandType
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Zero when absent, because an Integer field cannot be Nothing. A missing id therefore
        ''' cannot be told apart from a sent zero.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CommandIdField As Integer
        
        ''' <summary>
        ''' Declared as an array of the base condition, but it may hold transition, folder or state
        ''' instances. The serializer records each element's actual type, so the element is read
        ''' back as the same subtype.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ConditionsField() As EpdmVaultCondition
        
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
        Public Property CommandId() As Integer
            Get
                Return Me.CommandIdField
            End Get
            Set
                ' Value comparison: assigning 7 over 7 is silent, while 7 over 0 raises once.
                If (Me.CommandIdField.Equals(value) <> true) Then
                    Me.CommandIdField = value
                    Me.RaisePropertyChanged("CommandId")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Conditions() As EpdmVaultCondition()
            Get
                Return Me.ConditionsField
            End Get
            Set
                ' Reference comparison. Replacing an element in the existing array raises nothing;
                ' only assigning a new array does.
                If (Object.ReferenceEquals(Me.ConditionsField, value) <> true) Then
                    Me.ConditionsField = value
                    Me.RaisePropertyChanged("Conditions")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    ''' <summary>
    ''' Base of the condition types, carrying only an integer id. The KnownType attributes let the
    ''' serializer read and write those three subtypes wherever this base type is declared. A new
    ''' subtype must be listed here as well, or serializing it inside Conditions fails.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="EpdmVaultCondition", [Namespace]:="http://schemas.datacontract.org/2004/07/SolbeLia.ObveVik.ActivityService.Interfaces"),  _
     System.Runtime.Serialization.KnownTypeAttribute(GetType(EpdmVaultTransition)),  _
     System.Runtime.Serialization.KnownTypeAttribute(GetType(EpdmVaultFolder)),  _
     System.Runtime.Serialization.KnownTypeAttribute(GetType(EpdmVaultState)),  _
     System.SerializableAttribute()>  _
    Public Class EpdmVaultCondition
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Zero when absent, and inherited unchanged by every subtype.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IdField As Integer
        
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
        Public Property Id() As Integer
            Get
                Return Me.IdField
            End Get
            Set
                ' The same id value can appear on different subtypes; only the runtime type of the
                ' instance tells them apart.
                If (Me.IdField.Equals(value) <> true) Then
                    Me.IdField = value
                    Me.RaisePropertyChanged("Id")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Protected so that subtypes such as EpdmVaultFolder can raise notifications through the
        ''' base event, which Visual Basic does not let a derived class raise directly.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    ''' <summary>
    ''' Adds no members. Its runtime type alone marks the condition as a transition, and the
    ''' serializer records that type so it survives the round trip.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="EpdmVaultTransition", [Namespace]:="http://schemas.datacontract.org/2004/07/SolbeLia.ObveVik.ActivityService.Interfaces"),  _
     System.SerializableAttribute()>  _
    Public Class EpdmVaultTransition
        Inherits EpdmVaultCondition
    End Class
    
    ''' <summary>
    ''' A folder condition that adds IncludeSubFolders to the inherited id. The serializer writes
    ''' the base members first and then this type's own member.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="EpdmVaultFolder", [Namespace]:="http://schemas.datacontract.org/2004/07/SolbeLia.ObveVik.ActivityService.Interfaces"),  _
     System.SerializableAttribute()>  _
    Public Class EpdmVaultFolder
        Inherits EpdmVaultCondition
        
        ''' <summary>
        ''' Reads as False when the incoming data omits it.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IncludeSubFoldersField As Boolean
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property IncludeSubFolders() As Boolean
            Get
                Return Me.IncludeSubFoldersField
            End Get
            Set
                ' Raises through the inherited RaisePropertyChanged, so listeners attached to the
                ' base PropertyChanged event see this change too.
                If (Me.IncludeSubFoldersField.Equals(value) <> true) Then
                    Me.IncludeSubFoldersField = value
                    Me.RaisePropertyChanged("IncludeSubFolders")
                End If
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Adds no members. As with the transition type, only its runtime type sets it apart from a
    ''' plain condition on the wire.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="EpdmVaultState", [Namespace]:="http://schemas.datacontract.org/2004/07/SolbeLia.ObveVik.ActivityService.Interfaces"),  _
     System.SerializableAttribute()>  _
    Public Class EpdmVaultState
        Inherits EpdmVaultCondition
    End Class
End Namespace

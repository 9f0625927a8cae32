<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RemoteIssue
    Inherits AbstractRemoteEntity

    Private affectsVersionsField As RemoteVersion()

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property affectsVersions() As RemoteVersion()
        Get
            Return Me.affectsVersionsField
        End Get
        Set(ByVal value As RemoteVersion())
            Me.affectsVersionsField = value
        End Set
    End Property

    Private customFieldValuesField As RemoteCustomFieldValue()

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property customFieldValues() As RemoteCustomFieldValue()
        Get
            Return Me.customFieldValuesField
        End Get
        Set(ByVal value As RemoteCustomFieldValue())
            Me.customFieldValuesField = value
        End Set
    End Property

    Private descriptionField As String

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property description() As String
        Get
            Return Me.descriptionField
        End Get
        Set(ByVal value As String)
            Me.descriptionField = value
        End Set
    End Property

    Private fixVersionsField As RemoteVersion()

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property fixVersions() As RemoteVersion()
        Get
            Return Me.fixVersionsField
        End Get
        Set(ByVal value As RemoteVersion())
            Me.fixVersionsField = value
        End Set
    End Property

    Private keyField As String

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property key() As String
        Get
            Return Me.keyField
        End Get
        Set(ByVal value As String)
            Me.keyField = value
        End Set
    End Property

    Private resolutionField As String

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property resolution() As String
        Get
            Return Me.resolutionField
        End Get
        Set(ByVal value As String)
            Me.resolutionField = value
        End Set
    End Property

    Private statusField As String

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property status() As String
        Get
            Return Me.statusField
        End Get
        Set(ByVal value As String)
            Me.statusField = value
        End Set
    End Property

    Private summaryField As String

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property summary() As String
        Get
            Return Me.summaryField
        End Get
        Set(ByVal value As String)
            Me.summaryField = value
        End Set
    End Property

    Private typeField As String

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property type() As String
        Get
            Return Me.typeField
        End Get
        Set(ByVal value As String)
            Me.typeField = value
        End Set
    End Property
End Class

<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RemoteVersion
    Inherits AbstractNamedRemoteEntity

    Private archivedField As Boolean

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property archived() As Boolean
        Get
            Return Me.archivedField
        End Get
        Set(ByVal value As Boolean)
            Me.archivedField = value
        End Set
    End Property

    Private releaseDateField As System.Nullable(Of Date)

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property releaseDate() As System.Nullable(Of Date)
        Get
            Return Me.releaseDateField
        End Get
        Set(ByVal value As System.Nullable(Of Date))
            Me.releaseDateField = value
        End Set
    End Property
End Class

<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RemoteCustomFieldValue

    Private customfieldIdField As String

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property customfieldId() As String
        Get
            Return Me.customfieldIdField
        End Get
        Set(ByVal value As String)
            Me.customfieldIdField = value
        End Set
    End Property

    Private valuesField As String()

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property values() As String()
        Get
            Return Me.valuesField
        End Get
        Set(ByVal value As String())
            Me.valuesField = value
        End Set
    End Property
End Class

<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.SoapIncludeAttribute(GetType(RemoteIssueType)), System.Xml.Serialization.SoapIncludeAttribute(GetType(RemotePriority)), System.Xml.Serialization.SoapIncludeAttribute(GetType(RemoteResolution)), System.Xml.Serialization.SoapIncludeAttribute(GetType(RemoteStatus))> _
Public MustInherit Class AbstractRemoteConstant
    Inherits AbstractNamedRemoteEntity
End Class

<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RemoteIssueType
    Inherits AbstractRemoteConstant
End Class

<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RemotePriority
    Inherits AbstractRemoteConstant
End Class

<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RemoteResolution
    Inherits AbstractRemoteConstant
End Class

<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RemoteStatus
    Inherits AbstractRemoteConstant
End Class

<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RemoteComponent
    Inherits AbstractNamedRemoteEntity
End Class

<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RemoteField
    Inherits AbstractNamedRemoteEntity
End Class

<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RemoteFilter
    Inherits AbstractNamedRemoteEntity
End Class

<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RemoteNamedObject
    Inherits AbstractNamedRemoteEntity
End Class

<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RemoteSecurityLevel
    Inherits AbstractNamedRemoteEntity
End Class

<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RemoteConfiguration
End Class

<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RemoteServerInfo
End Class

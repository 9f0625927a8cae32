<Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.0.3.0"),  _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

    Public Shared ReadOnly Property [Default]() As MySettings
        Get
            Return defaultInstance
        End Get
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("5")>
    Public Property NewListItemCount() As Integer
        Get
            Return CType(Me("NewListItemCount"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("NewListItemCount") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("False")>
    Public Property AddListBox() As Boolean
        Get
            Return CType(Me("AddListBox"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("AddListBox") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("0")>
    Public Property AddNewListDialogTop() As Integer
        Get
            Return CType(Me("AddNewListDialogTop"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("AddNewListDialogTop") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("0")>
    Public Property AddNewListDialogLeft() As Integer
        Get
            Return CType(Me("AddNewListDialogLeft"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("AddNewListDialogLeft") = value
        End Set
    End Property
End Class

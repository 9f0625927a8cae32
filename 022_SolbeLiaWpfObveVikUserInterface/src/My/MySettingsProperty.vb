' Gives the assembly a My.Settings shortcut that forwards each read to the Settings class's
' Default property instead of holding its own settings object.
Option Strict On
Option Explicit On


Namespace My
    
    ''' <summary>
    ''' Exposes My.Settings as the shared, synchronized default Settings instance for this assembly.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty
        
        ''' <summary>
        ''' Because the module hides its name, callers write My.Settings, and the help keyword
        ''' points to that same name.
        ''' </summary>
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.SolbeLia.Wpf.ObveVik.UserInterface.Settings
            Get
                ' No instance is made or cached here, so creating and sharing the object is left
                ' to Default.
                Return Global.SolbeLia.Wpf.ObveVik.UserInterface.Settings.Default
            End Get
        End Property
    End Module
End Namespace

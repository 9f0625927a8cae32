' Hosts the application inside SolidWorks as a COM add-in that loads at startup. ConnectToSW
' starts usage tracking, connects through the base class and opens home mode. InitializeServices
' builds the shared services, the view and mode factories and an RPC host, and TerminateServices
' tears them down. GetService falls back to those objects when the base class has no match. Each
' paired Invoke and Enable method forwards its own name to the command manager, and
' HandleException reports errors through the translation service when one is available.
Imports SolbeLia.AutomateWorks.Application
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application
Imports SolbeLia.SolidWorks.AddIn
Imports SolbeLia.Wpf
Imports System.Runtime.InteropServices
Imports SolidWorksTools

<CLSCompliant(False)>
<ComVisible(True)>
<Guid("4307C0F5-5ABA-19A6-618C-A9D0ADAB1217")>
<SwAddinAttribute(Description:="Design automation add-in for SolidWorks", LoadAtStartup:=True, Title:="AutomateWorks 6")>
Public Class SwAddin
    Inherits AddinBase
#Region "Constants Members"
#End Region

#Region "Public Members"

#End Region

#Region "Non Public Members"

    ''' <summary>
    ''' These four fields are set in InitializeServices and released in TerminateServices. The
    ''' services and both factories are also the fallback sources that GetService searches.
    ''' </summary>
    Private _services As Services
    Private _viewFactory As ViewFactory
    Private _modeFactory As ModeFactory
    Private _rpcServiceHost As RpcServiceHost

#End Region

#Region "Construction and Initialization"


#End Region

#Region "Methods"

    ''' Bind command manager methods if necessary
    Public Overridable Sub Modes_AutomateWorksHomeMode_Invoke()
        ' Each Invoke method passes its own name through NameOf, so the method name is the lookup
        ' key. Renaming a method changes the key the command manager receives.
        CommandManager.InvokeCommand(NameOf(Modes_AutomateWorksHomeMode_Invoke))
    End Sub
    Public Overridable Sub Modes_AutomateMode_Invoke()
        CommandManager.InvokeCommand(NameOf(Modes_AutomateMode_Invoke))
    End Sub
    Public Overridable Sub MainUserInterface_SolidWorksAddinMenu_OpenConfiguratorForRunningCommand_Invoke()
        CommandManager.InvokeCommand(NameOf(MainUserInterface_SolidWorksAddinMenu_OpenConfiguratorForRunningCommand_Invoke))
    End Sub
    Public Overridable Sub MainUserInterface_SolidWorksAddinMenu_OpenConfiguratorForEditingCommand_Invoke()
        CommandManager.InvokeCommand(NameOf(MainUserInterface_SolidWorksAddinMenu_OpenConfiguratorForEditingCommand_Invoke))
    End Sub
    Public Overridable Sub MainUserInterface_SolidWorksAddinMenu_NewConfiguratorCommand_Invoke()
        CommandManager.InvokeCommand(NameOf(MainUserInterface_SolidWorksAddinMenu_NewConfiguratorCommand_Invoke))
    End Sub
    Public Overridable Sub MainUserInterface_SolidWorksAddinMenu_RunConfiguratorCommand_Invoke()
        CommandManager.InvokeCommand(NameOf(MainUserInterface_SolidWorksAddinMenu_RunConfiguratorCommand_Invoke))
    End Sub
    Public Overridable Sub MainUserInterface_SolidWorksAddinMenu_EditConfiguratorCommand_Invoke()
        CommandManager.InvokeCommand(NameOf(MainUserInterface_SolidWorksAddinMenu_EditConfiguratorCommand_Invoke))
    End Sub
    Public Overridable Sub MainUserInterface_SolidWorksHelpMenu_ShowAboutDialogCommand_Invoke()
        CommandManager.InvokeCommand(NameOf(MainUserInterface_SolidWorksHelpMenu_ShowAboutDialogCommand_Invoke))
    End Sub
    Public Overridable Sub MainUserInterface_SolidWorksHelpMenu_ShowHelpCommand_Invoke()
        CommandManager.InvokeCommand(NameOf(MainUserInterface_SolidWorksHelpMenu_ShowHelpCommand_Invoke))
    End Sub
    Public Overridable Sub Modes_ActivationMode_Invoke()
        CommandManager.InvokeCommand(NameOf(Modes_ActivationMode_Invoke))
    End Sub
    Public Overridable Sub Modes_AutomateWorksSettingsMode_Invoke()
        CommandManager.InvokeCommand(NameOf(Modes_AutomateWorksSettingsMode_Invoke))
    End Sub

    ''' Bind command manager methods if necessary
    Public Overridable Function Modes_AutomateWorksHomeMode_Enable() As Integer
        ' Each Enable method returns whatever integer state the command manager reports for the
        ' key built from its own name.
        Return CommandManager.GetCommandState(NameOf(Modes_AutomateWorksHomeMode_Enable))
    End Function
    Public Overridable Function Modes_AutomateMode_Enable() As Integer
        Return CommandManager.GetCommandState(NameOf(Modes_AutomateMode_Enable))
    End Function
    Public Overridable Function MainUserInterface_SolidWorksAddinMenu_OpenConfiguratorForRunningCommand_Enable() As Integer
        Return CommandManager.GetCommandState(NameOf(MainUserInterface_SolidWorksAddinMenu_OpenConfiguratorForRunningCommand_Enable))
    End Function
    Public Overridable Function MainUserInterface_SolidWorksAddinMenu_OpenConfiguratorForEditingCommand_Enable() As Integer
        Return CommandManager.GetCommandState(NameOf(MainUserInterface_SolidWorksAddinMenu_OpenConfiguratorForEditingCommand_Enable))
    End Function
    Public Overridable Function MainUserInterface_SolidWorksAddinMenu_NewConfiguratorCommand_Enable() As Integer
        Return CommandManager.GetCommandState(NameOf(MainUserInterface_SolidWorksAddinMenu_NewConfiguratorCommand_Enable))
    End Function
    Public Overridable Function MainUserInterface_SolidWorksAddinMenu_RunConfiguratorCommand_Enable() As Integer
        Return CommandManager.GetCommandState(NameOf(MainUserInterface_SolidWorksAddinMenu_RunConfiguratorCommand_Enable))
    End Function
    Public Overridable Function MainUserInterface_SolidWorksAddinMenu_EditConfiguratorCommand_Enable() As Integer
        Return CommandManager.GetCommandState(NameOf(MainUserInterface_SolidWorksAddinMenu_EditConfiguratorCommand_Enable))
    End Function
    Public Overridable Function MainUserInterface_SolidWorksHelpMenu_ShowAboutDialogCommand_Enable() As Integer
        Return CommandManager.GetCommandState(NameOf(MainUserInterface_SolidWorksHelpMenu_ShowAboutDialogCommand_Enable))
    End Function
    Public Overridable Function MainUserInterface_SolidWorksHelpMenu_ShowHelpCommand_Enable() As Integer
        Return CommandManager.GetCommandState(NameOf(MainUserInterface_SolidWorksHelpMenu_ShowHelpCommand_Enable))
    End Function
    Public Overridable Function Modes_ActivationMode_Enable() As Integer
        Return CommandManager.GetCommandState(NameOf(Modes_ActivationMode_Enable))
    End Function
    Public Overridable Function Modes_AutomateWorksSettingsMode_Enable() As Integer
        Return CommandManager.GetCommandState(NameOf(Modes_AutomateWorksSettingsMode_Enable))
    End Function

    Public Overrides Sub InitializeServices()

        ' The factories exist before MyBase.InitializeServices runs, so GetService can already
        ' return them from that point on.
        _services = New Services(SolidWorks, Application)
        _viewFactory = New ViewFactory(Me.GetType.Assembly, "AddIn")
        _viewFactory.Initialize(Application.CreateSettings().Theme)
        _modeFactory = New CallingAssemblyModeFactory(Application)
        _modeFactory.Initialize("AddIn")
        MyBase.InitializeServices()
        ' While connected, the add-in runs the steps the stand-alone and command-line programs send.
        _rpcServiceHost = New RpcServiceHost(Application)
        ' The RPC host is opened last, after all the other services are in place.
        _rpcServiceHost.Open()

    End Sub

    Public Overrides Sub TerminateServices()

        ' The null-conditional call covers the case where InitializeServices stopped before the
        ' host was created. The host is closed first, so remote requests stop before the base and
        ' the shared services are torn down.
        _rpcServiceHost?.Close()
        MyBase.TerminateServices()
        _services.Dispose()
        _viewFactory = Nothing
        _modeFactory = Nothing

    End Sub

    Public Overrides Function GetService(Of T As Class)() As T

        ' Lookup order is the base class first, then the mode factory, then the view factory, then
        ' the shared services. A type that both factories match, such as a shared base type, gets
        ' the mode factory. Asking for the ViewFactory type, for example, returns _viewFactory
        ' once the base class finds nothing.
        Dim service As T = MyBase.GetService(Of T)
        If service Is Nothing
            Dim services As Object() = New Object() {_modeFactory, _viewFactory}
            For Each current As Object In services
                If GetType(T).IsAssignableFrom(current.GetType)
                    Return CType(current, T)
                End If
            Next
            ' If no source matches, this call's result is returned as it is, which may be Nothing.
            Return _services.GetService(Of T)
        Else
            Return service
        End If

    End Function

    Protected Overrides Function CreateApplication() As IApplication

        Return New AutomateWorksApplication(Me)

    End Function

    Protected Overrides Function GetCommandManagerBaseId() As Integer

        ' This fixed value is handed to the base class as the command manager's base id.
        Return 100

    End Function

    Protected Overrides Function GetSolidWorksMaximumSupportedVersion() As Version

        Return Nothing

    End Function

    Protected Overrides Function GetPartnerEntitlement() As String

        Return "YOUR_PARTNER_ENTITLEMENT_KEY"

    End Function

    Protected Overrides Function GetSolidWorksMinimumSupportedVersion() As Version

        ' This sets 19.0 as the lowest SolidWorks revision the base class is told the add-in
        ' supports.
        Return New Version(19, 0)

    End Function

    Protected Overrides Sub HandleException(ex As Exception)


        Dim msg As String = String.Empty
        Dim translator As ITranslationProvider = Me.GetService(Of ITranslationProvider)

        If translator IsNot Nothing
            ' The key is built from the exception's full type name. A
            ' System.IO.FileNotFoundException, for example, gives
            ' "Exceptions.System.IO.FileNotFoundException". The exception's own message goes along
            ' as the second argument.
            Dim key As String = String.Format("Exceptions.{0}",
                                              ex.GetType.FullName)
            msg = translator.Translate(key, ex.Message)
        End If
        
        ' With no translator, or an empty translation, the full ex.ToString text is shown instead,
        ' which includes the type, the message and the stack trace.
        If String.IsNullOrEmpty(msg)
            MsgBox(ex.ToString)
        Else
            MsgBox(msg)
        End If

    End Sub

    Public Overrides Sub OnApplicationTerminated()

        MyBase.OnApplicationTerminated()
        ' The usage proxy is shut down after the base handling, matching the start made in
        ' ConnectToSW.
        AutomateWorksApplication.TerminateUsageProxy

    End Sub

    Protected Overrides Sub InitializeCommandManager()

        MyBase.InitializeCommandManager()

        ' This runs after the base initialization and adds the presenter's help menu as a global
        ' menu.
        Call CommandManager _
             .AddGlobalMenu(Application.Presenter.HelpMenu)


    End Sub

    Protected Overrides Sub TerminateCommandManager()

        MyBase.TerminateCommandManager()

    End Sub

    Public Overrides Function ConnectToSW(ThisSW As Object,
                                          Cookie As Integer) As Boolean

        Dim sw As Global.SolidWorks.Interop.sldworks.SldWorks = ThisSW
        ' The usage proxy is started before the base connect and gets the last dotted part of the
        ' assembly name. An assembly named "A.B.AddIn", for example, reports "AddIn", along with
        ' the add-in version and the SolidWorks revision.
        Dim name As String = Me.GetType.Assembly.GetName.Name
        AutomateWorksApplication _
            .InitializeUsageProxy(name.Split("."c).Last,
                                  My.Application.Info.Version,
                                  "SolidWorks",
                                  sw.RevisionNumber)
        Dim success As Boolean = MyBase.ConnectToSW(ThisSW, Cookie)
        ' On success the application opens its home mode. On failure the proxy started above is
        ' shut down again, so nothing is left running for a connection that never happened.
        If success Then
            Call Application.ActivateHomeMode()
        Else
            AutomateWorksApplication.TerminateUsageProxy
        End If
        Return success

    End Function

    Public Overrides Function DisconnectFromSW() As Boolean

        Return MyBase.DisconnectFromSW

    End Function

    Public Sub ExecuteCommand(argument As String)

        ' This public entry point passes the argument text straight to the application's
        ' ExecuteCommand.
        Call Application.ExecuteCommand(argument)

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Shadows hides the base property behind one typed as Application. Code in this class can then
    ''' call members such as Presenter, ActivateHomeMode and ExecuteCommand on it directly.
    ''' </summary>
    Public Shadows ReadOnly Property Application As Application
        Get
            Return MyBase.Application
        End Get

    End Property

#End Region


End Class

Imports System.Threading.Tasks
Imports SolbeLia.Interfaces.Application

Namespace Global.SolbeLia.Library.Application

    ''' <summary>
    ''' Base of an application that describes its product (names of the registry key, help file,
    ''' solution and licence) and hands the managers it builds to its host. Usage is sent at the end
    ''' of the session through SendUsageAsync.
    ''' </summary>
    Public MustInherit Class Application
        Inherits ApplicationBase

        Protected Sub New(host As IApplicationHost)
            MyBase.New(host)
        End Sub

        Public Property DataFolderName As String
        Public Property RegistryProductString As String
        Public Property RegistrySubProductString As String
        Public Property SolutionName As String
        Public Property ProductId As Integer
        Public Property HtmlHelpName As String
        Public Property ServerName As String
        Public Property ProductKeyString As String
        Public Property ApplicationId As SolbeLia.Interfaces.Security.Application
        Public Property CommandManagerObject As Object
        Public Property SelectableObjectValidationManagerObject As Object
        Public Property ModelessDialogFactoryObject As Object
        Public Property SelectionSettingsManagerObject As Object

        ''' <summary>
        ''' The HKCU key of the product, for example "Software\GarneRia Software\AutomateWorks 6".
        ''' </summary>
        Public ReadOnly Property RegistryKeyName As String
            Get
                Return "Software\" & RegistrySubProductString & "\" & RegistryProductString
            End Get
        End Property

        ''' <summary>
        ''' The help file beside the application's assembly.
        ''' </summary>
        Public Overrides ReadOnly Property HelpFileName As String
            Get
                If String.IsNullOrEmpty(HtmlHelpName) Then Return String.Empty
                Return IO.Path.Combine(IO.Path.GetDirectoryName(Me.GetType().Assembly.Location), HtmlHelpName)
            End Get
        End Property

        Protected Overrides ReadOnly Property ApplicationName As String
            Get
                Return ProductKeyString
            End Get
        End Property

        ''' <summary>
        ''' Sends the usage recorded in this session; the base has nothing to send.
        ''' </summary>
        Protected Overridable Function SendUsageAsync() As System.Threading.Tasks.Task
            Return System.Threading.Tasks.Task.FromResult(True)
        End Function

        ''' <summary>
        ''' Sends the usage and terminates the application.
        ''' </summary>
        Public Overrides Sub TerminateApplication()
            MyBase.TerminateApplication()
            SendUsageAsync()
        End Sub

    End Class

End Namespace

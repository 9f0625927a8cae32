Imports System.Runtime.Serialization

#Region " Cleanup "

''' <summary>
''' Quits the connected application
''' </summary>
<CommandType(CommandType.CleanUp)>
<SelectionType(SelectionType.Unknown)>
Public Class CleanUpCommand
    Inherits JobExecutionCommand

    Public Sub New()

        ' Call the constructor of the base class
        MyBase.New()

    End Sub

    ''' <summary>
    ''' Returns an empty string, while the other control commands here return Nothing.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return String.Empty
        End Get
    End Property

    Public Overrides ReadOnly Property Value As Object
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides Function ToString() As String

        ' Return string representation
        Return "Clean up SolidWorks processes."

    End Function

End Class

#End Region

#Region " Start-up application "

''' <summary>
''' Starts up an iteration of SolidWorks
''' </summary>
<CommandType(CommandType.StartUpSolidWorks)>
<SelectionType(SelectionType.Unknown)>
Public Class StartUpSolidWorksCommand
    Inherits JobExecutionCommand

    ''' <summary>
    ''' Holds Version exactly as entered, which may be a release number or a year. See
    ''' ActualSwRevision.
    ''' </summary>
    Private _version As Integer

    Private _maximizeWindow As Boolean

    Public Sub New()


    End Sub

    ''' <summary>
    ''' Defines version of SolidWorks to be loaded.
    ''' <remarks>
    ''' Enter the release number. E.g. enter 28 for SolidWorks 2020. Let value to zero (default) to load the latest
    ''' version.
    ''' </remarks>
    ''' </summary>
    ''' <value>An integer number that represents the SolidWorks revision.</value>
    ''' <returns>An integer number that represents the SolidWorks revision.</returns>
    <DataMember()>
    <CommandArgument()>
    <Value(True)>
    <System.ComponentModel.Category("Behavior")>
    <System.ComponentModel.DisplayName("Version")>
    <System.ComponentModel.Description("Version of SolidWorks to start.")>
    Public Property Version As Integer
        Get
            Return _version
        End Get
        Set(value As Integer)
            _version = value
        End Set
    End Property

    <DataMember()>
    <CommandArgument()>
    <Value(True)>
    <System.ComponentModel.Category("Behavior")>
    <System.ComponentModel.DisplayName("MaximizeWindow")>
    <System.ComponentModel.Description("Maximize SolidWorks window after starting up SolidWorks.")>
    Public Property MaximizeWindow As Boolean
        Get
            Return _maximizeWindow
        End Get
        Set(value As Boolean)
            _maximizeWindow = value
        End Set
    End Property

    Public ReadOnly Property ActualSwRevision As Integer
        Get
            ' Accepts either a year or a release number. 2020 gives 2020 - 1992 = 28. Entering
            ' 28 gives a negative result, so 28 is returned unchanged. Zero stays zero, which
            ' the Version remarks reserve for the latest version.
            Dim revision As Integer = _version - 1992
            If revision < 0 Then
                revision = _version
            End If
            Return revision
        End Get
    End Property

    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property Value As Object
        Get
            Return _version
        End Get
    End Property

    Public Overrides Function ToString() As String

        Dim stringRepresentation As String

        ' Return string representation
        If _version > 0 Then
            ' Shows Version as entered, not ActualSwRevision, so 2020 and 28 print
            ' differently.
            stringRepresentation = String.Format("Start SolidWorks {0}", _version)
        Else
            stringRepresentation = String.Format("Start SolidWorks")
        End If
        Return stringRepresentation

    End Function

End Class

#End Region

#Region " Shut-down SolidWorks "

''' <summary>
''' Shuts down an iteration of SolidWorks
''' </summary>
<CommandType(CommandType.ShutDownSolidWorks)>
<SelectionType(SelectionType.Unknown)>
Public Class ShutDownSolidWorksCommand
    Inherits JobExecutionCommand

    Public Sub New()

    End Sub

    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property Value As Object
        Get
            Return Nothing
        End Get
    End Property

End Class

#End Region

#Region " Unload SolidWorks Add-ins "

''' <summary>
''' Base class of commands that manage a SolidWorks Add-In.
''' </summary>
<DataContract()>
<SelectionType(SelectionType.Unknown)>
Public MustInherit Class SolidWorksAddInCommand
    Inherits JobExecutionCommand

    Private _progId As Guid

    ''' <summary>
    ''' ProgId is typed as Guid, so a textual program identifier cannot be stored here.
    ''' </summary>
    Protected Sub New()

    End Sub

    <DataMember()>
    <CommandArgument()>
    <Value(True)>
    Public Property ProgId As Guid
        Get
            Return _progId
        End Get
        Set(value As Guid)
            _progId = value
        End Set
    End Property

    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property Value As Object
        Get
            ' LoadSolidWorksAddInCommand overrides this and also returns ProgId, as do Unload
            ' and Disable.
            Return ProgId
        End Get
    End Property

    ''' <summary>
    ''' Unload and Disable override this text. The load command repeats it unchanged.
    ''' </summary>
    Public Overrides Function ToString() As String

        ' Return string representation
        Return "Load SolidWorks Add-In."

    End Function

End Class

''' <summary>
''' Loads a SolidWorks Add-In.
''' </summary>
<DataContract()>
<CommandType(CommandType.LoadSolidWorksAddIn)>
<SelectionType(SelectionType.Unknown)>
Public Class LoadSolidWorksAddInCommand
    Inherits SolidWorksAddInCommand

    Public Sub New()

        MyBase.New()

    End Sub

    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property Value As Object
        Get
            Return ProgId
        End Get
    End Property

    Public Overrides Function ToString() As String

        ' Return string representation
        Return "Load SolidWorks Add-In."

    End Function

End Class

''' <summary>
''' Unloads a SolidWorks Add-In.
''' </summary>
<DataContract()>
<CommandType(CommandType.UnloadSolidWorksAddIn)>
<SelectionType(SelectionType.Unknown)>
Public Class UnloadSolidWorksAddInCommand
    Inherits SolidWorksAddInCommand

    Public Sub New()

        MyBase.New()

    End Sub

    Public Overrides Function ToString() As String

        ' Return string representation
        Return "Unload SolidWorks Add-In."

    End Function

End Class

''' <summary>
''' Disables a SolidWorks Add-In (by setting it's 'load at startup'-setting to false).
''' </summary>
<CommandType(CommandType.UnloadSolidWorksAddIn, IsHidden:=True)>
Public Class DisableSolidWorksAddInCommand
    Inherits SolidWorksAddInCommand

    ''' <summary>
    ''' Shares the UnloadSolidWorksAddIn command type but is marked hidden. Unlike its siblings
    ''' it has no DataContract or SelectionType attribute.
    ''' </summary>
    Public Sub New()

        MyBase.New()

    End Sub

    Public Overrides Function ToString() As String

        ' Return string representation
        Return "Disable SolidWorks Add-In."

    End Function

End Class

#End Region

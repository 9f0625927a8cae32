Imports System.Activities
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.ObveVik.ActivityService.Interfaces
Imports SolbeLia.SolidWorks.PdmEnterprise
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.ObveVik.Activities

''' <summary>
'''  Create command argument for specified file input.
''' </summary>
<CLSCompliant(False)>
<ActivityGroup("Interact with EPDM")>
Public Class CreateCommandArgumentForFilePath
    Inherits VaultActivity

    #Region "Constructor"

    Public Sub New()
        ' Defaults to 0, which the Version property treats as the latest version, so an unset
        ' Version fetches the newest file.
        Me.Version = New InArgument(Of Integer)(New VisualBasicValue(Of Integer)("0"))
    End Sub

    #End Region

    #Region "Input Properties"

    ''' <summary>
    ''' A local path to a file.
    ''' </summary>
    <RequiredArgument>
    <OverloadGroup("LocalPath")>
    <Category("Input")>
    <Description("Local path of vault file to get.")>
    Public Property Path As InArgument(Of String)

    ''' <summary>
    ''' A version to get.
    ''' </summary>
    ''' <remarks>
    ''' 0 indicates the latest version.
    ''' </remarks>
    <Category("Input")>
    <Description("File version to get.")>
    Public Property Version As InArgument(Of Integer)

    #End Region

    #Region "Property References"

    ''' <summary>
    ''' A delegate which takes command argument.
    ''' </summary>
    <Browsable(False)>
    Public Property UseArgument As UseCommandArgumentDelegate

    #End Region

    #Region "Execute Override"

    ''' <summary>
    ''' Execute this activity.
    ''' </summary>
    ''' <param name="context">Native activity context.</param>
    Protected Overrides Sub Execute(ByVal context As NativeActivityContext)
        ' The base checks for cancellation and opens the bound vault connection before the file is
        ' looked up below.
        MyBase.Execute(context)

        ' Do nothing if disabled.
        If Not Me.IsEnabled.Get(context)  Then
            Me.OnCompleted(context)
            Return
        End If

        If Me.IsCancellationRequested(context) Then
            Return
        End If

        Dim connection = Me.GetVaultConnection(context)

        Dim vaultFile = Me.GetVaultObject(context, connection)

        ' Create special command argument variables with select file data.
        Dim data = New CommandData()
        ' These three variables carry the file id, its parent folder id and its local path, so the
        ' selection field activities can read them from the same CommandData.
        Dim variables = New List(Of CommandVariable)()

        Dim variable = New CommandVariable()
        variable.Type = CommandVariableType.FileId
        variable.Value = vaultFile.Id
        variables.Add(variable)

        variable = New CommandVariable()
        variable.Type = CommandVariableType.ParentFolderId
        ' DirectCast requires the returned IEpdmFile to be a File. Any other implementation throws
        ' InvalidCastException here.
        variable.Value = DirectCast(vaultFile, File).ParentFolder.Id
        variables.Add(variable)

        variable = New CommandVariable()
        variable.Type = CommandVariableType.SelectionFilePath
        variable.Value = vaultFile.LocalPath
        variables.Add(variable)

        data.Variables = variables

        ' With no handler the activity completes at once and the built CommandData is not passed
        ' on.
        If Not Me.UseArgument Is Nothing AndAlso Not Me.UseArgument.Handler Is Nothing Then
            ' For the next fully inline activity.

            ' Create arguments for activity.
            Dim arguments = New Dictionary(Of String, Object)()
            ' ScheduleDelegate binds arguments by name, so this key must equal the delegate's
            ' Argument property name. NameOf keeps the two in step.
            arguments.Add(NameOf(Me.UseArgument.Argument), data)

            ' Execute activity.
            context.ScheduleDelegate(Me.UseArgument, arguments, AddressOf Me.OnCompleted)
        Else
            ' For the compiled activity.

            Me.OnCompleted(context)
        End If
    End Sub

    #End Region

    #Region "Protected Methods"

    ''' <summary>
    ''' Get the IEpdmFile on which to operate.
    ''' </summary>
    ''' <param name="c">Native activity context.</param>
    ''' <param name="vault">Vault connection to search.</param>
    ''' <returns>IEpdmFile</returns>
    Protected Function GetVaultObject(ByVal c As NativeActivityContext, ByVal vault As VaultConnection) As IEpdmFile

        Dim fileVersion = Me.Version.Get(c)
        Dim filePath = Me.Path.Get(c)

        Return vault.Vault.GetFile(filePath, fileVersion)

    End Function

    #End Region

End Class

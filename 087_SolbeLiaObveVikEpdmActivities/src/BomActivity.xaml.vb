' Reads the computed bill of materials of a vault file for a chosen version, BOM name and
' configuration, and writes it to Value. When an attached handler exists, it also runs that
' handler with the BOM bound under the name "BOM", and completes when the handler returns. In the
' designer, the inputs default to version 0, BOM name "BOM" and configuration "Default".
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.SolidWorks.PdmEnterprise
Imports System.Xml.Serialization

Public Class UseBomDelegate
    Inherits ActivityDelegate

    ''' <summary>
    ''' The property name BOM must match the dictionary key passed to ScheduleDelegate in Execute,
    ''' or the handler receives no value.
    ''' </summary>
    Public Property BOM As DelegateInArgument(Of Api.IEpdmBom)

End Class

<Api.ActivityGroup("Interact with EPDM")>
<CLSCompliant(False)>
Public Class BomActivity
    Inherits VaultActivity

    <RequiredArgument>
    <Category("Input")>
    <Description("File whose variable to read.")>
    Public Property File As New InArgument(Of Api.IEpdmFile) With {.Expression = New Microsoft.VisualBasic.Activities.VisualBasicValue(Of Api.IEpdmFile)()}

    <Category("Behavior")>
    <Description("Version to get. 0 = latest.")>
    Public Property Version As New InArgument(Of Integer) With {.Expression = New Microsoft.VisualBasic.Activities.VisualBasicValue(Of Integer)("0")}

    <Category("Behavior")>
    <Description("Name of the BOM")>
    Public Property BomName As New InArgument(Of String) With {.Expression = New Microsoft.VisualBasic.Activities.VisualBasicValue(Of String)("""BOM""")}

    <Category("Behavior")>
    <Description("Name of the configuration")>
    Public Property ConfigurationName As New InArgument(Of String) With {.Expression = New Microsoft.VisualBasic.Activities.VisualBasicValue(Of String)("""Default""")}

    <Category("Output")>
    <Description("The BOM.")>
    Public Property Value As OutArgument(Of Api.IEpdmBom)

    <Browsable(False)>
    Public Property UseValue As UseBomDelegate

    Protected Overrides Sub Execute(context As NativeActivityContext)
        Dim obveVik = GetObveVik(context)
        If obveVik IsNot Nothing AndAlso obveVik.IsCancellationRequested() Then
            Return
        End If

        MyBase.Execute(context)

        Dim _file As Api.IEpdmFile = Me.File.Get(context)
        Dim _version As Integer = Me.Version.Get(context)
        Dim _bomName As String = Me.BomName.Get(context)
        Dim _configurationName As String = Me.ConfigurationName.Get(context)

        ' This starts empty and is passed as the last argument to GetComputedBom; its value after
        ' the call is not read here.
        Dim configuration As String = String.Empty

        ' DirectCast succeeds only when the input's runtime type is File; any other IEpdmFile
        ' implementation raises InvalidCastException here.
        Dim _bom = DirectCast(_file, File).GetComputedBom(_version, _bomName, _configurationName, configuration)

        Me.Value.Set(context, _bom)

        ' With no delegate or no handler, the activity completes right away after setting Value.
        If Me.UseValue Is Nothing OrElse Me.UseValue.Handler Is Nothing Then
            OnCompleted(context)
            Return
        End If

        Dim variables = New Dictionary(Of String, Object) From {{"BOM", _bom}}
        context.ScheduleDelegate(Me.UseValue, variables, AddressOf OnCompleted)
    End Sub

End Class

' Copies a chosen numbered version of each file it is given out of the vault, along with options
' for read-only state and referenced files. HandleFile reads the Version argument and five boolean
' arguments from the context and fills a new FileGetSpecification with the booleans. It then calls
' file.GetVersionCopy with the version and the specification. Any exception is wrapped in a
' VaultActivityException that names the file.
Imports SolbeLia.ObveVik.Activities.Api
Imports System.Activities
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.SolidWorks.PdmEnterprise

<ActivityGroup("Interact with EPDM")>
<CLSCompliant(False)>
Public Class GetVersionCopy
    Inherits FileActivity

    <RequiredArgument>
    <Category("Input")>
    <Description("Version to get.")>
    Public Property Version As InArgument(Of Integer) = New InArgument(Of Integer)(New VisualBasicValue(Of Integer)("0"))

    <Category("Input")>
    <Description("")>
    Public Property MakeReadOnly As InArgument(Of Boolean) = New InArgument(Of Boolean)(New VisualBasicValue(Of Boolean)("True"))

    <Category("Input")>
    <Description("")>
    Public Property Refs As InArgument(Of Boolean) = New InArgument(Of Boolean)(New VisualBasicValue(Of Boolean)("True"))

    <Category("Input")>
    <Description("")>
    Public Property RefsOverwriteLocked As InArgument(Of Boolean) = New InArgument(Of Boolean)(New VisualBasicValue(Of Boolean)("False"))

    <Category("Input")>
    <Description("")>
    Public Property RefsLatestVersion As InArgument(Of Boolean) = New InArgument(Of Boolean)(New VisualBasicValue(Of Boolean)("False"))

    <Category("Input")>
    <Description("")>
    Public Property RefsOnlyMissing As InArgument(Of Boolean) = New InArgument(Of Boolean)(New VisualBasicValue(Of Boolean)("False"))

    Protected Overrides Sub HandleFile(c As NativeActivityContext, file As File)
        Dim versionValue = Me.Version.Get(c)

        ' The specification is rebuilt per file, so each call reads the current argument values.
        Dim spec = New FileGetSpecification()
        spec.MakeReadOnly = Me.MakeReadOnly.Get(c)
        spec.Refs = Me.Refs.Get(c)
        spec.RefsOverwriteLocked = Me.RefsOverwriteLocked.Get(c)
        spec.RefsLatestVersion = Me.RefsLatestVersion.Get(c)
        spec.RefsOnlyMissing = Me.RefsOnlyMissing.Get(c)

        Try
            file.GetVersionCopy(versionValue, spec)
        Catch ex As Exception
            ' Wrapping keeps the underlying error as the inner exception and adds the file name to
            ' the message.
            Throw New VaultActivityException($"Could not get version copy for file: {file.Name}", ex)
        End Try
    End Sub
End Class

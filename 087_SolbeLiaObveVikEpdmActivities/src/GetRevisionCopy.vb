' Copies a chosen revision of each file it is given out of the vault, along with options for
' read-only state and referenced files. HandleFile reads the Revision argument and five boolean
' arguments from the workflow context and packs the booleans into a new FileGetSpecification. It
' then passes the revision and the specification to file.GetRevisionCopy. Any failure is rethrown
' as a VaultActivityException whose message names the file.
Imports SolbeLia.ObveVik.Activities.Api
Imports System.Activities
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.SolidWorks.PdmEnterprise

<ActivityGroup("Interact with EPDM")>
<CLSCompliant(False)>
Public Class GetRevisionCopy
    Inherits FileActivity

    <RequiredArgument>
    <Category("Input")>
    <Description("Revision to get.")>
    Public Property Revision As InArgument(Of String) = New InArgument(Of String)(New VisualBasicValue(Of String)())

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
        Dim revisionValue = Me.Revision.Get(c)

        ' A fresh specification is built on every call, so settings never carry over from one file
        ' to the next.
        Dim spec = New FileGetSpecification()
        spec.MakeReadOnly = Me.MakeReadOnly.Get(c)
        spec.Refs = Me.Refs.Get(c)
        spec.RefsOverwriteLocked = Me.RefsOverwriteLocked.Get(c)
        spec.RefsLatestVersion = Me.RefsLatestVersion.Get(c)
        spec.RefsOnlyMissing = Me.RefsOnlyMissing.Get(c)

        Try
            file.GetRevisionCopy(revisionValue, spec)
        Catch ex As Exception
            ' The original exception is kept as the inner exception, while the new message says
            ' which file failed.
            Throw New VaultActivityException($"Could not get revision copy for file: {file.Name}", ex)
        End Try
    End Sub
End Class

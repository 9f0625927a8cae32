' Holds seven yes/no options for getting a file copy from a vault and turns them into the
' EdmGetFlag bitmask that the PDM interop expects. CreateFrom copies the options from a
' PdmGetFileCopyCommand. GetFlags then ORs in one flag for each option that is True. ToString
' renders every option on its own line for display or logging. Instances hold no state beyond the
' seven properties.
Imports System.Text
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad

Public Class FileGetSpecification
    Implements IFileGetSpecification
    Public Property DisableRefresh As Boolean Implements IFileGetSpecification.DisableRefresh
    Public Property ForPreview As Boolean Implements IFileGetSpecification.ForPreview
    Public Property MakeReadOnly As Boolean Implements IFileGetSpecification.MakeReadOnly
    Public Property Refs As Boolean Implements IFileGetSpecification.Refs
    Public Property RefsOnlyMissing As Boolean Implements IFileGetSpecification.RefsOnlyMissing
    Public Property RefsOverwriteLocked As Boolean Implements IFileGetSpecification.RefsOverwriteLocked
    Public Property RefsLatestVersion As Boolean Implements IFileGetSpecification.RefsLatestVersion

    ''' <summary>
    ''' Starts from 0, meaning no flags, and ORs in the matching flag for each True option. If all
    ''' seven are False the result is 0. For example, MakeReadOnly and Refs both True gives
    ''' EdmGet_MakeReadOnly Or EdmGet_Refs.
    ''' </summary>
    Friend Function GetFlags() As EPDM.Interop.epdm.EdmGetFlag
        Dim result As EPDM.Interop.epdm.EdmGetFlag = 0

        If DisableRefresh Then result = result Or EPDM.Interop.epdm.EdmGetFlag.EdmGet_DisableRefresh
        If ForPreview Then result = result Or EPDM.Interop.epdm.EdmGetFlag.EdmGet_ForPreview
        If MakeReadOnly Then result = result Or EPDM.Interop.epdm.EdmGetFlag.EdmGet_MakeReadOnly
        If Refs Then result = result Or EPDM.Interop.epdm.EdmGetFlag.EdmGet_Refs
        If RefsOnlyMissing Then result = result Or EPDM.Interop.epdm.EdmGetFlag.EdmGet_RefsOnlyMissing
        If RefsOverwriteLocked Then result = result Or EPDM.Interop.epdm.EdmGetFlag.EdmGet_RefsOverwriteLocked
        If RefsLatestVersion Then result = result Or EPDM.Interop.epdm.EdmGetFlag.EdmGet_RefsLatestVersion

        Return result
    End Function

    ''' <summary>
    ''' Copies the command field by field. An option added to this class must also be copied here,
    ''' or it stays False.
    ''' </summary>
    Friend Shared Function CreateFrom(command As PdmGetFileCopyCommand) As FileGetSpecification
        Dim result As New FileGetSpecification
        With command
            result.DisableRefresh = .DisableRefresh
            result.ForPreview = .ForPreview
            result.MakeReadOnly = .MakeReadOnly
            result.Refs = .Refs
            result.RefsOnlyMissing = .RefsOnlyMissing
            result.RefsOverwriteLocked = .RefsOverwriteLocked
            result.RefsLatestVersion = .RefsLatestVersion
        End With
        Return result
    End Function

    ''' <summary>
    ''' Produces seven lines of the form "Name = 'True'" joined by line breaks, with no break after
    ''' the last line.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim writer As New System.Text.StringBuilder()

        writer.AppendFormat("DisableRefresh = '{0}'", DisableRefresh)
        writer.AppendLine()
        writer.AppendFormat("ForPreview = '{0}'", ForPreview)
        writer.AppendLine()
        writer.AppendFormat("MakeReadOnly = '{0}'", MakeReadOnly)
        writer.AppendLine()
        writer.AppendFormat("Refs = '{0}'", Refs)
        writer.AppendLine()
        writer.AppendFormat("RefsOnlyMissing = '{0}'", RefsOnlyMissing)
        writer.AppendLine()
        writer.AppendFormat("RefsOverwriteLocked = '{0}'", RefsOverwriteLocked)
        writer.AppendLine()
        writer.AppendFormat("RefsLatestVersion = '{0}'", RefsLatestVersion)

        Return writer.ToString()
    End Function
End Class

' Decides whether a hook definition applies to an incoming vault command. IsValid first matches
' the command type, then checks the definition's transition, folder and state conditions against
' the variables carried in the CommandData. It queries the vault only to resolve folders. Create
' is a thin factory over the null-checking constructor.
Imports EPDM.Interop.epdm
Imports SolbeLia.SolidWorks.EpdmAddin.ObveVikService

Public Class HookWrapper

    Private _definition As HookDefinition
    Public ReadOnly Property Definition As HookDefinition
        Get
            Return _definition
        End Get
    End Property
    Public Sub New(ByVal d As HookDefinition)
        If d Is Nothing Then
            Throw New ArgumentNullException("d", "Cannot create hook wrapper.")
        End If
        _definition = d
    End Sub
    ''' <summary>
    ''' A condition group passes when the definition has none of that kind. Otherwise transitions
    ''' and folders need a matching command variable, while any state condition makes the hook fail.
    ''' Missing or non-numeric id variables return False at once.
    ''' </summary>
    Public Overridable Function IsValid(ByVal t As EdmCmdType, ByVal c As CommandData, ByVal vault As IEdmVault15) As Boolean
        Dim ci = _definition.Type.CommandId
        If ci <> t Then Return False
        Dim hasTransition As Boolean = False
        Dim hasFolder As Boolean = False
        Dim notHasState As Boolean = False
        Dim tcs = Definition.Type.Conditions.Where(Function(tc) TypeOf tc Is EpdmVaultTransition)
        Dim tcids = tcs.Select(Function(tc) tc.Id)
        ' Example: with transition conditions 5 and 7, a TransitionId variable of "7" passes,
        ' while "x" or no variable returns False.
        If tcids.Count > 0 Then
            Dim ctv = c.Variables.FirstOrDefault(Function(v) v.Type = CommandVariableType.TransitionId)
            If ctv Is Nothing Then Return False
            Dim cti As Integer
            If Not Integer.TryParse(ctv.Value, cti) Then Return False
            hasTransition = tcids.Contains(cti)
        Else
            hasTransition = True
        End If

        Dim fcs = Definition.Type.Conditions.Where(Function(fc) TypeOf fc Is EpdmVaultFolder).[Select](Function(fc) DirectCast(fc, EpdmVaultFolder))
        If fcs.Count > 0 Then
            Dim cfv = c.Variables.FirstOrDefault(Function(v) v.Type = CommandVariableType.ParentFolderId)
            If cfv Is Nothing Then Return False
            Dim cfi As Integer
            If Not Integer.TryParse(cfv.Value, cfi) Then Return False

            Dim folder As IEdmFolder8 = Nothing
            Try
                folder = TryCast(vault.GetObject(EdmObjectType.EdmObject_Folder, cfi), IEdmFolder8)
            Catch ex As Exception
            End Try
            ' The parent folder only has to exist in the vault; if the lookup fails in any way,
            ' the command is rejected.
            If folder Is Nothing Then Return False

            For Each fc As EpdmVaultFolder In fcs
                ' Conditions are tried in order, and the first match stops further checks.
                If Not hasFolder Then
                    If fc.IncludeSubFolders Then
                        ' commandpath must contains folder
                        Dim filev = c.Variables.FirstOrDefault(Function(v) v.Type = CommandVariableType.FilePath)
                        ' A missing or empty FilePath rejects the command outright, even if a
                        ' later folder condition could have matched.
                        If filev Is Nothing Then Return False
                        Dim cfp = filev.Value
                        If String.IsNullOrEmpty(cfp) Then Return False
                        ' The prefix tested is the condition folder's local path,
                        ' compared case-insensitively through ToUpper.
                        Dim condFolder As IEdmFolder8 = Nothing
                        Try
                            condFolder = TryCast(vault.GetObject(EdmObjectType.EdmObject_Folder, fc.Id), IEdmFolder8)
                        Catch ex As Exception
                        End Try
                        ' A condition folder that cannot be fetched is skipped instead of failing
                        ' the whole check.
                        If condFolder Is Nothing Then Continue For
                        If Not cfp.ToUpper().StartsWith(condFolder.LocalPath.ToUpper()) Then Continue For
                        hasFolder = True
                    Else
                        ' commandpath is folder
                        If fc.Id = cfi Then
                            ' Without subfolders, only the command's direct parent folder id
                            ' counts.
                            hasFolder = True
                        End If
                    End If
                End If

            Next
        Else
            hasFolder = True
        End If

        Dim scs = Definition.Type.Conditions.Where(Function(sc) TypeOf sc Is EpdmVaultState)
        Dim scids = scs.Select(Function(sc) sc.Id)
        If scids.Count <= 0 Then
            notHasState = True
        End If

        Return hasTransition And hasFolder And notHasState
    End Function

    Public Shared Function Create(ByVal d As HookDefinition) As HookWrapper
        Return New HookWrapper(d)
    End Function
End Class

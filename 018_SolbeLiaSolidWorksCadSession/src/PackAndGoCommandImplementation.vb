' Builds and runs a SolidWorks Pack and Go for the active model from the settings of a
' PackAndGoCommand. Execute copies the command's options onto the package and resolves the target
' folder against the model's folder or a PDM vault root. It then blanks the save-to names of
' documents under any exclude path. When a vault is named, it logs in and creates the vault
' folders the remaining save-to names need, and only then saves the package.
Imports System.IO
Imports SolbeLia.Interfaces
Imports SolbeLia.SolidWorks.PdmEnterprise
Imports SolidWorks.Interop.sldworks

Namespace SolbeLia.SolidWorks.CadSession

  Public Class PackAndGoCommandImplementation
    Inherits ModelingCommandImplementation(Of Interfaces.Cad.PackAndGoCommand)

    Friend Sub New(info As Interfaces.Cad.PackAndGoCommand, context As DocumentContext)
      MyBase.New(info, context)
    End Sub

    Public Overrides Sub Execute(token As Threading.CancellationToken)
      ' A non-blank Vault name switches the later target and exclude path decisions to the vault
      ' root.
      Dim usePDM = Not String.IsNullOrWhiteSpace(Command.Vault)

      Dim sw = Context.SolidWorks
      Dim model = GetActiveModel()
      If model Is Nothing Then Throw New NoActiveDocumentException()
      ' Only the major part of the revision string is parsed, so "27.1.0" gives 27; a non-numeric
      ' first part makes Integer.Parse throw.
      Dim revision = Integer.Parse(sw.RevisionNumber.Split("."c)(0))
      Dim PackAndGoSuppressedMemberError As Integer = 26
      Dim ext = model.Extension
      Dim package = model.Extension.GetPackAndGo()
      package.AddPrefix = Command.Prefix
      package.AddSuffix = Command.Suffix
      package.FlattenToSingleFolder = Command.FlattenToSingleFolder
      package.IncludeDrawings = Command.IncludeDrawings
      package.IncludeSimulationResults = Command.IncludeSimulationResults
      package.IncludeToolboxComponents = Command.IncludeToolBoxComponents
      ' IncludeSuppressed is set only for major revisions of 26 and above; older revisions keep
      ' the package default.
      If revision >= PackAndGoSuppressedMemberError Then
        package.IncludeSuppressed = Command.IncludeSuppressed
      End If

      'Solidworks does not like root ('\').
      Dim targetPath = Command.TargetPath
      ' A relative target is resolved against the model's own folder, e.g. model
      ' C:\Work\Frame.sldasm with target "Out" gives C:\Work\Out; GetFullPath also collapses ".."
      ' parts.
      If Not Path.IsPathRooted(targetPath) Then
        targetPath = Path.GetDirectoryName(model.GetPathName()) & Path.DirectorySeparatorChar & targetPath
        targetPath = Path.GetFullPath(targetPath)
      End If

      Dim PDMVault As Vault = Nothing

      If usePDM Then
        PDMVault = New Vault(Command.Vault)
        PDMVault.LoginAuto()
        ' In vault mode the raw command TargetPath is appended to the vault root, replacing the
        ' value resolved above.
        targetPath = PDMVault.RootFolderPath & Path.DirectorySeparatorChar & Command.TargetPath
      End If

      If Not String.IsNullOrWhiteSpace(targetPath) Then
        package.SetSaveToName(Command.OverrideSaveToName, targetPath)
      End If

      Dim totalExcludes As New List(Of String)
      Dim excludePath As String

      ' Rooted exclude paths are used as given; relative ones are kept only in vault mode,
      ' prefixed with the vault root, and are otherwise dropped.
      If Not String.IsNullOrEmpty(Command.ExcludePath) Then
        excludePath = Command.ExcludePath
        If Path.IsPathRooted(excludePath) Then
          totalExcludes.Add(excludePath)
        Else
          If usePDM Then
            excludePath = PDMVault.RootFolderPath _
              & Path.DirectorySeparatorChar & excludePath
            totalExcludes.Add(excludePath)
          End If
        End If
      End If

      If Command.ExcludePaths IsNot Nothing Then
        For Each excludePath In Command.ExcludePaths
          If Path.IsPathRooted(excludePath) Then
            totalExcludes.Add(excludePath)
          Else
            If usePDM Then
              excludePath = PDMVault.RootFolderPath _
                & Path.DirectorySeparatorChar & excludePath
              totalExcludes.Add(excludePath)
            End If
          End If
        Next
      End If



      If totalExcludes.Count > 0 Then ' Then apply first level selectivity

        Dim packAndGoCount = package.GetDocumentNamesCount 'number of paths
        Dim targetPaths As Object = Nothing
        Dim targetFiles As Object = Nothing

        If Not package.GetDocumentSaveToNames(targetPaths, targetFiles) Then
          Throw New InvalidOperationException("Failed to call GetDocumentSaveToNames.")
        End If

        Dim itemnames As Object = Nothing
        If Not package.GetDocumentNames(itemnames) Then 'path to source
          Throw New InvalidOperationException("Failed to call GetDocumentNames.")
        End If

        Dim excludeComponentIndex As New List(Of Integer) 'indexes of items that are excluded

        If itemnames Is Nothing Or targetPaths Is Nothing Then Throw New InvalidOperationException("Document names array is 'null'")
        Dim itemnameArray As String() = CType(itemnames, String())

        For index As Integer = 0 To itemnameArray.Count - 1 'iterate paths from source
          Dim itemName As String = itemnameArray(index)
          For Each excludePathItem In totalExcludes
            ' The match is a case-insensitive prefix test on the source path, and the Contains
            ' check records each index once even when several excludes match.
            If itemName.ToUpperInvariant.StartsWith(excludePathItem.ToUpperInvariant) AndAlso Not excludeComponentIndex.Contains(index) Then
              excludeComponentIndex.Add(index)
            End If
          Next
        Next

        Dim targetPathArray As String() = CType(targetPaths, String())

        ' Indexes taken from the source-name array are applied to the save-to array, so both
        ' arrays must list the documents in the same order.
        For Each excludeIndex As Integer In excludeComponentIndex
          targetPathArray(excludeIndex) = ""
        Next

        If Not package.SetDocumentSaveToNames(targetPathArray) Then
          Throw New InvalidOperationException("Failed to call SetDocumentSaveToNames.")
        End If
      End If

      'Save folder structure on vault... 
      If usePDM Then
        Dim mydirs As New List(Of String)
        Dim ps As Object = Nothing
        Dim fl As Object = Nothing
        package.GetDocumentSaveToNames(ps, fl)
        If ps IsNot Nothing Then
          Dim targetPathArray As String() = CType(ps, String())
          Dim vaultPath = PDMVault.RootFolderPath
          ' Each non-empty save-to path yields its folder relative to the vault root, e.g.
          ' C:\Vault\Proj\Sub\a.sldprt gives "Proj\Sub"; the +1 skips the separator after the
          ' root. Entries cleared by the excludes are skipped.
          For Each t In targetPathArray
            If Not String.IsNullOrEmpty(t) Then
              Dim d = Path.GetDirectoryName(t) 'the parent folder being copied goes to the specified path
              Dim av = d.Substring(vaultPath.Length + 1, d.Length - vaultPath.Length - 1)
              If Not mydirs.Contains(av) Then
                mydirs.Add(av)
              End If
            End If
          Next
        End If
        ' The folders are added to the vault before the save below, so they already exist when the
        ' package writes into them.
        If mydirs.Count > 0 Then PDMVault.AddFolders(mydirs)
      End If
      model.Extension.SavePackAndGo(package)

    End Sub

  End Class

End Namespace

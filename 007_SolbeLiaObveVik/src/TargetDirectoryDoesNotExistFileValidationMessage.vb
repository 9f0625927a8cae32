' Validates that an output file's target directory exists. A file passes when no profile is
' selected or the profile creates target directories. Otherwise the directory is checked in the
' vault when it maps to a vault view, and on the local file system when it does not.
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.SolidWorks.PdmEnterprise

Namespace SolbeLia.ObveVik
 Public Class TargetDirectoryDoesNotExistFileValidationMessage
  Inherits OutputFileValidationMessage

  Private _vaultConnectionFactory As Func(Of IVaultView, IVaultConnection)

  Friend Sub New(modePresenter As BatchModePresenter, item As TableViewItemPresenter, outputTypePresenter As PrintModeOutputTypePresenter)
   MyBase.New(modePresenter, item, outputTypePresenter)
  End Sub

#Region "Methods"

  Protected Overrides Function OnValidateFile(p As PrintModeOutputFilePresenter) As Boolean
   Dim grid = p.ParentItem.TableView
   Dim batchModePresenter = CType(grid?.Mode?.Presenter, BatchModePresenter)
   Dim modeProfileSection = batchModePresenter?.SelectedProfile
   ' True means valid, so no message is shown when there is no profile to consult.
   If modeProfileSection Is Nothing Then Return True
   If modeProfileSection.CreateTargetDirectory Then Return True
   Dim targetDirectory = PathHelper.GetDirectoryName(p.FullPath)
   Dim view = GetVaultView(p)
   ' Without a vault view, the directory is checked on the local file system.
   If view Is Nothing Then Return IO.Directory.Exists(targetDirectory)
   Dim connection = batchModePresenter.GetVaultConnection(view)
   ' Only FolderNotFoundException counts as a missing folder; any other vault error propagates to
   ' the caller.
   Try
    connection.Vault.GetFolder(targetDirectory)
    Return True
   Catch ex As FolderNotFoundException
    Return False
   End Try
  End Function

  Public Overrides ReadOnly Property Message As String
   Get
    Return $"Target directory for {Me.OutputType.DisplayName} does not exist."
   End Get
  End Property

  Public Overrides ReadOnly Property DetailedMessage As String
   Get
    Dim output = TryCast(Me.OutputType, PrintModeOutputFilePresenter)
    ' Falls back to the short message when the output type is not a file presenter and therefore
    ' has no path.
    If output Is Nothing Then Return Me.Message
    Dim targetDirectory = PathHelper.GetDirectoryName(output.FullPath)
    Return $"Target directory for {Me.OutputType.DisplayName} does not exist: {targetDirectory}"
   End Get
  End Property

  ''' <summary>
  ''' Only ItemItemPresenter rows are looked up in the vault; other rows get Nothing and are checked
  ''' locally.
  ''' </summary>
  Private Function GetVaultView(p As PrintModeOutputFilePresenter) As IVaultView
   If Not TypeOf Me.ItemPresenter Is ItemItemPresenter Then Return Nothing
   Dim targetDirectory = PathHelper.GetDirectoryName(p.FullPath)
   Return Me.ModePresenter.GetVaultView(targetDirectory)
  End Function 'GetVaultView

#End Region 'Methods

End Class 'TargetDirectoryDoesNotExistFileValidationMessage
End Namespace 'SolbeLia.ObveVik

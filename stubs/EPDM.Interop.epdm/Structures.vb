' Stand-in for the SOLIDWORKS PDM Professional (EPDM) interop (EPDM.Interop.epdm): its structures.
' Fields are those the project reads or writes.

Namespace EPDM.Interop.epdm

    Public Structure EdmCmd
        Public meCmdType As EdmCmdType
        Public mlCmdID As Integer
        Public mpoVault As Object
        Public mpoExtra As Object
        Public mbsComment As String
        Public mbCancel As Short
        Public mlParentWnd As Integer
        Public mlCurrentFolderID As Integer
    End Structure

    Public Structure EdmCmdData
        Public mlObjectID1 As Integer
        Public mlObjectID2 As Integer
        Public mlObjectID3 As Integer
        Public mlObjectID4 As Integer
        Public mbsStrData1 As String
        Public mbsStrData2 As String
        Public mlLongData1 As Integer
        Public mlLongData2 As Integer
        Public mpoExtra As Object
    End Structure

    Public Structure EdmAddInInfo
        Public mbsAddInName As String
        Public mbsCompany As String
        Public mbsDescription As String
        Public mlAddInVersion As Integer
        Public mlRequiredVersionMajor As Integer
        Public mlRequiredVersionMinor As Integer
    End Structure

    Public Structure EdmViewInfo
        Public mbsVaultName As String
        Public mbsVaultID As String
        Public mbsViewID As String
        Public mbsPath As String
        Public mbLoggedIn As Integer
    End Structure

    Public Structure EdmAddFileInfo
        Public mbsPath As String
        Public mbsNewName As String
        Public mlEdmAddFlags As Integer
        Public mlFileID As Integer
        Public mlSrcDocumentID As Integer
        Public mlSrcProjectID As Integer
    End Structure

    Public Structure EdmBatchError2
        Public mlErrorCode As Integer
        Public mlFileID As Integer
        Public mlVariableID As Integer
        Public mbsConfiguration As String
    End Structure

    ''' <summary>Filled by GetVersionVars with the version whose values were read.</summary>
    Public Structure EdmGetVarData
        Public mlVersionNo As Integer
    End Structure

    Public Structure EdmBomInfo
        Public mlBomID As Integer
        Public mbsBomName As String
    End Structure

    Public Structure EdmBomVersion
        Public mlVersion As Integer
        Public moDate As Date
        Public mbsComment As String
    End Structure

    Public Structure EdmBomColumn
        Public mlColumnID As Integer
        Public mbsCaption As String
        Public mlVariableID As Integer
    End Structure

    Public Structure EdmTaskSetupPage
        Public mbsPageName As String
        Public mlPageHwnd As Integer
        Public mpoPageImpl As Object
    End Structure

    Public Structure EdmTaskMenuCmd
        Public mlCmdID As Integer
        Public mbsMenuString As String
        Public mbsStatusBarHelp As String
        Public mlEdmMenuFlags As Integer
    End Structure

End Namespace

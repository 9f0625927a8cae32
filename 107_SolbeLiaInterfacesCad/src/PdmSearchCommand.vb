' Describes a PDM vault search made of many optional filter arguments, a list of variables to
' read, and a written list that receives the results. Vault and the Nothing value come from
' PdmCommand. SearchResults goes to the list named by ResultListName under ResultListMode, which
' the constructor sets to Clear, and Variables is read from the list named by VariablesListName.
' ObjectName is built from the command arguments rather than stored.
Imports SolbeLia.ObveVik.Activities.Api.ApiDescriptions
Imports System.Runtime.Serialization

<DataContract()>
<CommandType(CommandType.PdmSearch)>
<SelectionType(SelectionType.Unknown)>
Public Class PdmSearchCommand
    Inherits PdmCommand

#Region "Arguments"
    ''' <summary>
    ''' The filters are nullable, so a caller can leave a flag, id or date unset, which is different
    ''' from False, zero or a chosen date. None of these arguments is a data member, so data
    ''' contract serialization does not carry them.
    ''' </summary>
    <CommandArgument(True)> Public Property AllVersions As Boolean?
    <CommandArgument(True)> Public Property ContentText As String
    <CommandArgument(True)> Public Property ContentTextExact As Boolean?
    <CommandArgument(True)> Public Property ContentTextInBody As Boolean?
    <CommandArgument(True)> Public Property ContentTextInProperties As Boolean?
    <CommandArgument(True)> Public Property ContentTextOr As Boolean?
    <CommandArgument(True)> Public Property FindFiles As Boolean?
    <CommandArgument(True)> Public Property FindFolders As Boolean?
    <CommandArgument(True)> Public Property FindItems As Boolean?
    <CommandArgument(True)> Public Property Folder As String
    <CommandArgument(True)> Public Property FolderId As Integer?
    <CommandArgument(True)> Public Property HistoryAfter As DateTime?
    <CommandArgument(True)> Public Property HistoryBefore As DateTime?
    <CommandArgument(True)> Public Property HistoryString As String
    <CommandArgument(True)> Public Property HistoryStringConfiguration As Boolean?
    <CommandArgument(True)> Public Property HistoryStringFileName As Boolean?
    <CommandArgument(True)> Public Property HistoryStringLabels As Boolean?
    <CommandArgument(True)> Public Property HistoryStringRevisionComment As Boolean?
    <CommandArgument(True)> Public Property HistoryStringStateComment As Boolean?
    <CommandArgument(True)> Public Property HistoryStringVariableValues As Boolean?
    <CommandArgument(True)> Public Property HistoryStringVersionComment As Boolean?
    <CommandArgument(True)> Public Property Label As String
    <CommandArgument(True)> Public Property LabelAfter As DateTime?
    <CommandArgument(True)> Public Property LabelBefore As DateTime?
    <CommandArgument(True)> Public Property LabelByUser As String
    <CommandArgument(True)> Public Property LabelComment As Boolean?
    <CommandArgument(True)> Public Property Locked As Boolean?
    <CommandArgument(True)> Public Property LockedBy As String
    <CommandArgument(True)> Public Property Name As String
    <CommandArgument(True)> Public Property Recursive As Boolean?
    <CommandArgument(True)> Public Property StateAfter As DateTime?
    <CommandArgument(True)> Public Property StateBefore As DateTime?
    <CommandArgument(True)> Public Property StateByUser As String
    <CommandArgument(True)> Public Property StateHistoric As Boolean?
    <CommandArgument(True)> Public Property StateId As Integer?
    <CommandArgument(True)> Public Property StateName As String
    <CommandArgument(True)> Public Property Unlocked As Boolean?
    <CommandArgument(True)> Public Property VersionComment As String
    <CommandArgument(True)> Public Property VersionAfter As DateTime?
    <CommandArgument(True)> Public Property VersionBefore As DateTime?
    <CommandArgument(True)> Public Property VersionsByUser As String
    <CommandArgument(True)> Public Property WorkflowName As String
#End Region

#Region "Properties"

    ''' <summary>
    ''' SearchResults has no DataMember, so a serialized command carries only the list name and
    ''' mode, not the result rows.
    ''' </summary>
    <ListPropertyName(NameOf(ResultListName), ApiDescriptions.ListPropertyType.Write)>
    <ListModePropertyName(NameOf(ResultListMode))>
    Public Property SearchResults As IList(Of String())

    <DataMember()>
    Public Property ResultListName As String
    <CommandArgument(True)>
    <DataMember()>
    Public Property ResultListMode As ListMode
    ''' <summary>
    ''' Variables is marked as a read list, the counterpart of the written SearchResults, and both
    ''' it and its list name are serialized.
    ''' </summary>
    <CommandArgument()>
    <DataMember()>
    <ListPropertyName(NameOf(VariablesListName), ApiDescriptions.ListPropertyType.Read)>
    Public Property Variables As IList(Of String())
    <CommandArgument()>
    <DataMember()>
    Public Property VariablesListName As String

    ''' <summary>
    ''' Clear is only the starting mode for new instances, because ResultListMode is a settable
    ''' argument that callers may overwrite.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ResultListMode = ListMode.Clear
    End Sub

#End Region

#Region "Command Result"


    ''' <summary>
    ''' Asks the base helper for the ObjectName form of the argument string and passes Nothing as
    ''' its second argument.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName() As String
        Get
            Return GetCommandArgumentString(Command.CommandArgumentStringType.ObjectName, Nothing)
        End Get
    End Property

#End Region
End Class

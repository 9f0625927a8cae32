' Describes a PDM bill-of-materials request on a file, with version, configuration and filter
' arguments, and a row list as its result. BomRows is tied to ResultListName as a written list
' whose mode comes from ResultListMode, which the constructor sets to Clear.
Imports SolbeLia.ObveVik.Activities.Api.ApiDescriptions
Imports System.Runtime.Serialization

<DataContract()>
<CommandType(CommandType.PdmBom)>
<SelectionType(SelectionType.Unknown)>
Public Class PdmBomCommand
    Inherits PdmFileCommand

#Region "Arguments"
    <CommandArgument(True)> Public Property Version As Integer
    <CommandArgument(True)> Public Property AsBuilt As Boolean?
    <CommandArgument(True)> Public Property ShowSelected As Boolean?
    <CommandArgument(True)> Public Property Name As String
    <CommandArgument(True)> Public Property Configuration As String
    <CommandArgument(True)> Public Property TopLevelOnly As Boolean?
#End Region

#Region "Properties"
    Public Sub New()
        MyBase.New()
        ResultListMode = ListMode.Clear
    End Sub
#End Region

#Region "Command Result and Property"

    <DataMember()>
    Public Property ResultListName As String
    ''' <summary>
    ''' Only ResultListName and ResultListMode are data members, so data contract serialization
    ''' leaves out the rows and the argument values.
    ''' </summary>
    <ListPropertyName(NameOf(ResultListName), ApiDescriptions.ListPropertyType.Write)>
    <ListModePropertyName(NameOf(ResultListMode))>
    Public Property BomRows As IList(Of String())
    <CommandArgument(True)>
    <DataMember()>
    Public Property ResultListMode As ListMode

#End Region
End Class

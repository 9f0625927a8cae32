' Requests a CAD BOM for a PDM file from a Name argument and writes the rows into the list named
' by ResultListName under ResultListMode, which starts as Clear.
Imports SolbeLia.ObveVik.Activities.Api.ApiDescriptions
Imports System.Runtime.Serialization

<DataContract()>
<CommandType(CommandType.PdmCadBom)>
<SelectionType(SelectionType.Unknown)>
Public Class PdmCadBomCommand
    Inherits PdmFileCommand

#Region "Arguments"
    <CommandArgument(True)> Public Property Name As String
#End Region

    <DataMember()>
    Public Property ResultListName As String
    ''' <summary>
    ''' BomRows carries no DataMember, so data contract serialization skips it.
    ''' </summary>
    <ListPropertyName(NameOf(ResultListName), ApiDescriptions.ListPropertyType.Write)>
    <ListModePropertyName(NameOf(ResultListMode))>
    Public Property BomRows As IList(Of String())
    <CommandArgument(True)>
    <DataMember()>
    Public Property ResultListMode As ListMode

#Region "Properties"
    Public Sub New()
        MyBase.New()
        ResultListMode = ListMode.Clear
    End Sub
#End Region

End Class

' Arguments for reading a text file from a path, optionally as rows split by a column separator.
' The result goes into a named list. Rows is tied by attributes to ResultListName for writing and
' to ResultListMode for how that list is updated; ResultListMode starts as Clear.
Imports System.Runtime.Serialization

<DataContract>
<CommandType(CommandType.ReadTextFile)>
<SelectionType(SelectionType.Unknown)>
Public Class ReadTextFileCommand
    Inherits TextFilePathCommand

#Region "Properties"

    <DataMember>
    <CommandArgument(False)>
    Public Property AsRows As Boolean

    <DataMember>
    <CommandArgument(False)>
    Public Property ColumnSeparator As String

    <DataMember>
    <CommandArgument(False)>
    Public Property ResultListName As String

    <ListPropertyName(NameOf(ResultListName), ListPropertyType.Write)>
    <ListModePropertyName(NameOf(ResultListMode))>
    Public Property Rows As IList(Of String())

    <DataMember>
    <CommandArgument(False)>
    Public Property ResultListMode As ListMode = ListMode.Clear

#End Region

#Region "Overrides"

    ''' <summary>
    ''' Built by the inherited GetCommandArgumentString rather than returning Handle as the base
    ''' class does.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return GetCommandArgumentString(CommandArgumentStringType.ObjectName, Nothing)
        End Get
    End Property

#End Region

End Class

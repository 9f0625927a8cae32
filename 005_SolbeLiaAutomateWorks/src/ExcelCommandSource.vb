' Publishes a fixed set of Excel-related commands and turns a chosen command description back into
' a runnable command object. Enumerating an instance yields the descriptions in the shared
' s_commands list, in list order. A caller then passes one of those descriptions to CreateCommand,
' which matches its MenuText and builds the matching command, giving it the BenchFactory inherited
' from CommandSource. Option Compare Text makes these MenuText comparisons case-insensitive text
' comparisons.
Option Compare Text

Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.AutomateWorks.Excel
Imports SolbeLia.Interfaces.Application

Public Class ExcelCommandSource
    Inherits CommandSource
    Implements ICommandFactory


    ''' <summary>
    ''' Every instance enumerates the same shared list, so the order of entries in s_commands is the
    ''' order callers see. The Select only adapts the element type to the IEnumerator(Of
    ''' CommandInfo) that the interface requires.
    ''' </summary>
    Public Overrides Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of CommandInfo) Implements System.Collections.Generic.IEnumerable(Of CommandInfo).GetEnumerator
        Return s_commands.Select(Function(c) CType(c, CommandInfo)).GetEnumerator()
    End Function


    ''' <summary>
    ''' Holds no state of its own, because the command list is shared and the factory comes from the
    ''' base class.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Only info.MenuText decides which command is built, so two descriptions with equal menu text
    ''' produce the same command type. A command that should be both listed and creatable needs a
    ''' StaticInfo entry in s_commands and a Case here.
    ''' </summary>
    Public Overloads Function CreateCommand(ByVal info As CommandInfo) As ICommand Implements ICommandFactory.CreateCommand
        ' Cases are tested from top to bottom and the first equal text wins. Under text
        ' comparison, "abc" and "ABC" count as equal, so two menu texts that differ only in case
        ' would reach the earlier Case.
        Select Case info.MenuText
            Case ActiveSheetFunctionDefine.MenuText
                Return New ActiveSheetFunctionDefine(BenchFactory)
            Case MacroWorkbookFunctionNameEdit.MenuText
                Return New MacroWorkbookFunctionNameEdit(BenchFactory)
            Case MacroWorkbookFunctionRename.MenuText
                Return New MacroWorkbookFunctionRename(BenchFactory)
            Case MacroWorkbookFunctionDelete.MenuText
                Return New MacroWorkbookFunctionDelete(BenchFactory)
            Case MacroWorkbookFunctionDefine.MenuText
                Return New MacroWorkbookFunctionDefine(BenchFactory)
            Case MacroWorkbookFunctionExecute.MenuText
                Return New MacroWorkbookFunctionExecute(BenchFactory)
            Case ActiveSheetFunctionBrowse.MenuText
                Return New ActiveSheetFunctionBrowse(BenchFactory)
            Case MacroWorkbookFunctionBrowse.MenuText
                Return New MacroWorkbookFunctionBrowse(BenchFactory)
            Case ActiveSheetFunctionExecute.MenuText
                Return New ActiveSheetFunctionExecute(BenchFactory)
            ' These two cases read the menu text through the type's Info member rather than
            ' through a MenuText member.
            Case ActiveSheetFunctionDataEdit.Info.MenuText
                Return New ActiveSheetFunctionDataEdit(BenchFactory)
            Case ActiveSheetFunctionRename.Info.MenuText
                Return New ActiveSheetFunctionRename(BenchFactory)
            Case ActiveSheetFunctionNameEdit.MenuText
                Return New ActiveSheetFunctionNameEdit(BenchFactory)
            Case ActiveSheetAutomationSettings.MenuText
                Return New ActiveSheetAutomationSettings(BenchFactory)
            Case ExecuteMacroInActiveSheet.MenuText
                Return New ExecuteMacroInActiveSheet(BenchFactory)
            Case ExecuteMacro.MenuText
                Return New ExecuteMacro(BenchFactory)
            Case DataPut.MenuText
                Return New DataPut(BenchFactory)
            Case BrowseTraditionalDefs.MenuText
                Return New BrowseTraditionalDefs(BenchFactory)
            Case DefineTraditionalFunction.MenuText
                Return New DefineTraditionalFunction(BenchFactory)
            Case ExecuteTraditionalFunction.MenuText
                Return New ExecuteTraditionalFunction(BenchFactory)
            Case ConvertXlfToXlFiles.MenuText
                Return New ConvertXlfToXlFiles(MyBase.BenchFactory)
            Case ExecuteAutomateMode.MenuText
                Return New ExecuteAutomateMode(BenchFactory)
            Case DownloadSamples.MenuText
                Return New DownloadSamples(BenchFactory)
            Case SubmitDefsToLibrary.MenuText
                Return New SubmitDefsToLibrary(BenchFactory)
            ' Menu text that matches no Case, including an empty string, yields Nothing rather
            ' than an exception, so callers must check the result.
            Case Else
                Return Nothing
        End Select
    End Function

#Region "Module definitions"

    ''' <summary>
    ''' Built once, when the class's shared fields are initialized, by reading each command type's
    ''' StaticInfo. Because it is Shared, all instances enumerate this one list.
    ''' </summary>
    Private Shared s_commands As New List(Of CommandInfo) From {
                                    ActiveSheetFunctionDefine.StaticInfo,
                                    ActiveSheetFunctionBrowse.StaticInfo,
                                    ActiveSheetFunctionExecute.StaticInfo,
                                    ActiveSheetFunctionNameEdit.StaticInfo,
                                    ActiveSheetFunctionRename.StaticInfo,
                                    MacroWorkbookFunctionDelete.StaticInfo,
                                    MacroWorkbookFunctionDefine.StaticInfo,
                                    MacroWorkbookFunctionBrowse.StaticInfo,
                                    MacroWorkbookFunctionExecute.StaticInfo,
                                    MacroWorkbookFunctionNameEdit.StaticInfo,
                                    MacroWorkbookFunctionRename.StaticInfo,
                                    ActiveSheetAutomationSettings.StaticInfo,
                                    ExecuteMacro.StaticInfo,
                                    ExecuteMacroInActiveSheet.StaticInfo,
                                    DataPut.StaticInfo,
                                    BrowseTraditionalDefs.StaticInfo,
                                    DefineTraditionalFunction.StaticInfo,
                                    ExecuteTraditionalFunction.StaticInfo,
                                    ConvertXlfToXlFiles.StaticInfo,
                                    DownloadSamples.StaticInfo,
                                    ExecuteAutomateMode.StaticInfo}

#End Region

End Class

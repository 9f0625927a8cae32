' Maps each PDM command object to the implementation that runs it, inside a document context that
' reports itself as PDM. CreateCommand checks the exact runtime type of the incoming command and
' builds the matching implementation, passing the command to its constructor. Any type not listed
' falls through to the base class, so commands shared with other contexts still resolve. Because
' the match is on the exact type, a subclass of a listed command is not caught by its parent's
' case and goes to the base instead.
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad

Public Class DocumentContext
    Inherits SolbeLia.SolidWorks.Common.DocumentContext
    ''' <summary>
    ''' Always reports Pdm, which lets callers tell this context apart from other contexts built on
    ''' the same base class.
    ''' </summary>
    Public Overrides ReadOnly Property ContextType() As SolbeLia.Interfaces.Cad.DocumentContextType
        Get
            Return DocumentContextType.Pdm
        End Get
    End Property
    Public Sub New(ByVal contextService As SolbeLia.Interfaces.Cad.IDocumentContextService)
        ' The context service is handed to the base class, which owns it; this class keeps no
        ' state of its own.
        MyBase.New(contextService)
    End Sub
    Public Overrides Function CreateCommand(ByVal info As Interfaces.Cad.Command) As Interfaces.Cad.CommandImplementation
        Dim implementation As CommandImplementation
        ' Select Case compares Type objects for equality, so the order of the cases does not
        ' change the result and each command type maps to exactly one implementation.
        Select Case info.GetType
            Case GetType(PdmLoginCommand)
                implementation = New PdmLoginCommandImplementation(info)
            Case GetType(PdmLoginWindowsCommand)
                implementation = New PdmLoginWindowsCommandImplementation(info)
            Case GetType(PdmAddFileCommand)
                implementation = New PdmAddFileCommandImplementation(info)
            Case GetType(PdmAddNewFileCommand)
                implementation = New PdmAddNewFileCommandImplementation(info)
            Case GetType(PdmAddFilesCommand)
                implementation = New PdmAddFilesCommandImplementation(info)
            Case GetType(PdmGetFileVersionCopyCommand)
                implementation = New PdmGetFileVersionCopyCommandImplementation(info)
            Case GetType(PdmGetFileRevisionCopyCommand)
                implementation = New PdmGetFileRevisionCopyCommandImplementation(info)
            Case GetType(PdmCreateFolderCommand)
                implementation = New PdmCreateFolderCommandImplementation(info)
            Case GetType(PdmCheckInFileCommand)
                implementation = New PdmCheckInFileCommandImplementation(info)
            Case GetType(PdmCheckInFilesCommand)
                implementation = New PdmCheckInFilesCommandImplementation(info)
            Case GetType(PdmCheckOutFileCommand)
                implementation = New PdmCheckOutFileCommandImplementation(info)
            Case GetType(PdmUndoCheckOutFileCommand)
                implementation = New PdmUndoCheckOutFileCommandImplementation(info)
            Case GetType(PdmCheckOutFilesCommand)
                implementation = New PdmCheckOutFilesCommandImplementation(info)
            Case GetType(PdmSetFolderVariablesCommand)
                implementation = New PdmSetFolderVariablesCommandImplementation(info)
            Case GetType(PdmSetFolderVariableCommand)
                implementation = New PdmSetFolderVariableCommandImplementation(info)
            Case GetType(PdmExecuteTemplateCommand)
                implementation = New PdmExecuteTemplateCommandImplementation(info)
            Case GetType(PdmSetFileVariableCommand)
                implementation = New PdmSetFileVariableCommandImplementation(info)
            Case GetType(PdmSetFileVariablesCommand)
                implementation = New PdmSetFileVariablesCommandImplementation(info)
            Case GetType(PdmSearchCommand)
                implementation = New PdmSearchCommandImplementation(info)
            Case GetType(PdmGetNextNumberCommand)
                implementation = New PdmGetNextNumberCommandImplementation(info)
            Case GetType(PdmBomCommand)
                implementation = New PdmBomCommandImplementation(info)
            Case GetType(PdmCadBomCommand)
                implementation = New PdmCadBomCommandImplementation(info)
            Case GetType(PdmGetFileVariablesCommand)
                implementation = New PdmGetFileVariablesCommandImplementation(info)
            Case Else
                ' Unlisted command types go to the base factory, which decides what to build or
                ' how to fail.
                implementation = MyBase.CreateCommand(info)
        End Select
        Return implementation
    End Function
End Class

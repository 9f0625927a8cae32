Imports SolbeLia.Interfaces.Cad

' Editors of the steps whose views edit the step itself: each serves its step to the view (Command),
' reads nothing more on Activate and writes nothing more on Apply.

Public Class ApplyDisplayStateCommandEditor
    Inherits TypedCommandEditorPresenter(Of ApplyDisplayStateCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class ArrangeDimensionsCommandEditor
    Inherits TypedCommandEditorPresenter(Of ArrangeDimensionsCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class ConfigurationCommandEditor
    Inherits TypedCommandEditorPresenter(Of ConfigurationCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class CopyFileCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of CopyFileCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class CreateFileCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of CreateFileCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class CreateTextFileCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of CreateTextFileCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class DeleteConfigurationCommandEditor
    Inherits TypedCommandEditorPresenter(Of DeleteConfigurationCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class DimensionCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of DimensionCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class DocumentCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of DocumentCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class GetNextNumberCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of GetNextNumberCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class HttpDeleteCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of HttpDeleteCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class HttpGetCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of HttpGetCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class HttpGetFileCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of HttpGetFileCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class HttpPatchCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of HttpPatchCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class HttpPostCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of HttpPostCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class HttpPostFileCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of HttpPostFileCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class HttpPutCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of HttpPutCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class InsertBomCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of InsertBomCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class InsertComponentCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of InsertComponentCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class MateComponentsCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of MateComponentsCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class OpenTextFileCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of OpenTextFileCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class PackAndGoCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of PackAndGoCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class PdmAddFileCommandEditor
    Inherits PdmFileCommandEditor(Of PdmAddFileCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class PdmAddNewFileCommandEditor
    Inherits PdmFileCommandEditor(Of PdmAddNewFileCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class PdmExecuteTemplateCommandEditor
    Inherits PdmFolderCommandEditor(Of PdmExecuteTemplateCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class PdmSetFileVariableCommandEditor
    Inherits PdmFileCommandEditor(Of PdmSetFileVariableCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class PdmSetFolderVariableCommandEditor
    Inherits PdmFolderCommandEditor(Of PdmSetFolderVariableCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class ReadCustomPropertiesCommandEditor
    Inherits TypedCommandEditorPresenter(Of ReadCustomPropertiesCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class ReadTextFileCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of ReadTextFileCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class RebuildCommandEditor
    Inherits TypedCommandEditorPresenter(Of RebuildCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class RenameFeatureCommandEditor
    Inherits TypedCommandEditorPresenter(Of RenameFeatureCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class RenderCommandEditor
    Inherits TypedCommandEditorPresenter(Of RenderCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class ReplaceAllComponentsCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of ReplaceAllComponentsCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class ReplaceComponentCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of ReplaceComponentCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class RunSolidWorksMacroCommandEditor
    Inherits TypedCommandEditorPresenter(Of RunSolidWorksMacroCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class SetAppearanceCommandEditor
    Inherits TypedCommandEditorPresenter(Of SetAppearanceCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class SetColorCommandEditor
    Inherits TypedCommandEditorPresenter(Of SetColorCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class SetComponentReferenceCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of SetComponentReferenceCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class SetCustomPropertiesCommandEditor
    Inherits TypedCommandEditorPresenter(Of SetCustomPropertiesCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class SetCustomPropertyCommandEditor
    Inherits TypedCommandEditorPresenter(Of SetCustomPropertyCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class SetDefaultValueCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of SetDefaultValueCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class SetLayerVisibilityCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of SetLayerVisibilityCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class SetPerspectiveCommandEditor
    Inherits TypedCommandEditorPresenter(Of SetPerspectiveCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class SetSettingCommandEditor
    Inherits TypedCommandEditorPresenter(Of SetSettingCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class SetViewPositionCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of SetViewPositionCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class SetViewScaleCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of SetViewScaleCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class SetVisibilityCommandEditor
    Inherits TypedCommandEditorPresenter(Of SetVisibilityCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class ShowNamedViewCommandEditor
    Inherits TypedCommandEditorPresenter(Of ShowNamedViewCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class StartUpSolidWorksCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of StartUpSolidWorksCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class SuppressCommandEditor
    Inherits TypedCommandEditorPresenter(Of SuppressCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class UploadDirectoryCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of UploadDirectoryCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class WriteTextFileCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of WriteTextFileCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class WriteTextFileLineCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of WriteTextFileLineCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Class ZoomToFitCommandEditor
    Inherits TypedCommandEditorPresenter(Of ZoomToFitCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

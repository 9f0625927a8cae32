' Presents a section that overrides output file or directory names for one classification using a
' property definition. The header sums up those settings, and validation flags a missing
' classification or a missing name definition.
Imports SolbeLia.ObveVik

Public Class OverrideFileNameSectionPresenter
    Inherits ProfileSectionPresenter(Of OverrideFileNameSection)

    Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer, section As OverrideFileNameSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Friend Overrides Sub UpdateHeader()
        MyBase.UpdateHeader()
        ' "(???)" marks any unset part of the header.
        Dim classificationName = "(???)"
        If Section.Classification IsNot Nothing Then
            classificationName = Section.Classification.DisplayName
        End If

        Dim fileNameDefinition = "file name"
        Dim propertyName = "(???)"
        ' FileNameDefinition wins when both are set. The directory definition is used only when it
        ' is Nothing, which also switches the wording. For example, classification "Part" with
        ' directory definition "Folder" gives "Override directory name in Part using Folder".
        If Section.FileNameDefinition IsNot Nothing Then
            propertyName = Section.FileNameDefinition.DisplayName
        ElseIf Section.DirectoryNameDefinition IsNot Nothing Then
            propertyName = Section.DirectoryNameDefinition.DisplayName
            fileNameDefinition = "directory name"
        End If

        Header = String.Format("Override {0} in {1} using {2}", fileNameDefinition, classificationName, propertyName)
    End Sub


    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New OverrideFileNameEditorPresenter(Me, editorClosed)
    End Function

    Protected Overrides Function DoValidate() As ValidationResultPresenter
        Dim validationResult = MyBase.DoValidate
        If Section.Classification Is Nothing Then
            validationResult.TryAddError(New ClassificationNotSelectedError(ServiceContainer))
        End If

        ' Both null checks are evaluated. The error fires only when neither definition is set, so
        ' either one alone passes.
        If Section.FileNameDefinition Is Nothing And Section.DirectoryNameDefinition Is Nothing Then
            validationResult.TryAddError(New OverrideFileNameMisconfiguredError(ServiceContainer))
        End If


        Return validationResult
    End Function


End Class

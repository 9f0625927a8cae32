Imports SolbeLia.ObveVik

''' <summary>
''' Adds a variable to a variable group.
''' </summary>
Public Class AddVariableMenuItem
    Inherits AddChildSectionMenuItem(Of VariableSection)

    Friend Sub New(parent As ProfileSectionContextMenuItem, localizationPath As String)
        MyBase.New(parent, localizationPath)
    End Sub
End Class

''' <summary>
''' Lists the variables that pass the filter; choosing one adds an input of it to the section.
''' </summary>
Public Class AddVariableContextMenuItem
    Inherits ProfileSectionContextMenuItem

    Private ReadOnly _variableFilter As Func(Of VariableSection, Boolean)

    Friend Sub New(parent As ProfileSectionContextMenuItem, variableFilter As Func(Of VariableSection, Boolean))
        MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.AddVariableContextMenuItem")
        _variableFilter = variableFilter
        CreateChildren()
    End Sub

    Private Sub CreateChildren()
        Dim root = SectionPresenter.Section.RootSection
        If root IsNot Nothing Then
            For Each variable In root.Variables.AllVariables.Where(_variableFilter)
                Children.Add(New AddVariableInputForVariableMenuItem(Me, variable))
            Next
        End If
        CanExecute = Children.Count > 0
    End Sub

    Public Overrides Sub Update()
        Children.Clear()
        CreateChildren()
    End Sub

    ''' <summary>
    ''' Adds an input of one variable.
    ''' </summary>
    Private NotInheritable Class AddVariableInputForVariableMenuItem
        Inherits ProfileSectionContextMenuItem

        Private ReadOnly _variable As VariableSection

        Friend Sub New(parent As ProfileSectionContextMenuItem, variable As VariableSection)
            MyBase.New(parent, parent.SectionPresenter)
            _variable = variable
            Header = variable.Name
            CanExecute = True
        End Sub

        Protected Overrides Sub DoExecute(parameter As Object)
            MyBase.DoExecute(parameter)
            Dim mode = ProfileEditorModePresenter.Mode
            Dim input = SectionPresenter.Section.AddChild(Of VariableInputSection)(Function() mode.GetDefaultTargetFeature(SectionPresenter.Section))
            input.Variable = _variable
            mode.Rebuild()
        End Sub
    End Class
End Class

''' <summary>
''' Builds a print mode profile from the print settings of the older ObveVik in the registry.
''' </summary>
Public Class ImportPrintSettingsMenuItem
    Inherits ProfileSectionContextMenuItem

    Friend Sub New(parent As ProfileSectionContextMenuItem)
        MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.ByType.PrintModeSection.ImportPrintSettingsMenuItem")
        CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        PrintSettingsImport.Import(DirectCast(SectionPresenter.Section, PrintModeSection))
        ProfileEditorModePresenter.Mode.Rebuild()
    End Sub
End Class

''' <summary>
''' The import of a custom property file into a variable group; this version has no reader for
''' such files, so the item stays disabled.
''' </summary>
Public Class ImportCustomPropertyFileMenuItem
    Inherits ProfileSectionContextMenuItem

    Friend Sub New(parent As ProfileSectionContextMenuItem)
        MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.ByType.VariablesSection.ImportCustomPropertyFileMenuItem")
        CanExecute = False
    End Sub
End Class

' Context-menu items that create a new child ProfileSection of type T under the menu's section,
' plus a column-group presenter that offers one such item. Both items build the child by
' reflection and add it to the model and to the presenter's Children. They then open the child's
' editor and finally ask the root presenter to update all context menus. One item inserts at a
' fixed index and the other appends.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class InsertChildSectionMenuItem(Of T As ProfileSection)
    Inherits ProfileSectionContextMenuItem

    ''' <summary>
    ''' Position used for both the model's AddChild and the presenter's Children.Insert; the initial
    ''' 0 is always overwritten by the constructor.
    ''' </summary>
    Private _index As Integer = 0

    Friend Sub New(parent As ProfileSectionContextMenuItem, localizationPath As String, index As Integer)
        MyBase.New(parent, localizationPath)
        Me.CanExecute = True
        _index = index
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        UsageProxy.ProfileEditor.ProfileSections.SectionCreated(GetType(T).Name.ToString())

        SectionPresenter.IsExpanded = True

        ' T must have a public constructor taking a single ProfileSection; otherwise
        ' GetConstructor returns Nothing and the Invoke call fails.
        Dim ctor = GetType(T).GetConstructor({GetType(ProfileSection)})
        Dim section = CType(ctor.Invoke({SectionPresenter.Section}), T)
        SectionPresenter.Section.AddChild(section, _index)
        Dim presenter = SectionPresenterFactory.Instance.Create(SectionPresenter, section)
        ' Uses the same _index that was passed to AddChild, so the presenter position matches the
        ' one requested of the model.
        SectionPresenter.Children.Insert(_index, presenter)
        SectionPresenter.ProfileEditorModePresenter.RequestEditorForExistingSection(section, False)

        SectionPresenter.Root.UpdateContextMenus()
    End Sub

    Public Overrides ReadOnly Property IconResourceKey As String
        Get
            Return GetType(T).Name
        End Get
    End Property

End Class

Public Class AddNewColumnSectionMenuItem(Of T As ProfileSection)
    Inherits ProfileSectionContextMenuItem

    Friend Sub New(parent As ProfileSectionContextMenuItem, localizationPath As String)
        MyBase.New(parent, localizationPath)
        Me.CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        UsageProxy.ProfileEditor.ProfileSections.SectionCreated(GetType(T).Name.ToString())

        SectionPresenter.IsExpanded = True

        Dim ctor = GetType(T).GetConstructor({GetType(ProfileSection)})
        Dim section = CType(ctor.Invoke({SectionPresenter.Section}), T)
        ' The index passed here is -1, paired with appending the presenter at the end of Children
        ' below.
        SectionPresenter.Section.AddChild(section, -1)
        Dim presenter = SectionPresenterFactory.Instance.Create(SectionPresenter, section)
        SectionPresenter.Children.Add(presenter)
        SectionPresenter.ProfileEditorModePresenter.RequestEditorForExistingSection(section, False)

        SectionPresenter.Root.UpdateContextMenus()
    End Sub

    Public Overrides ReadOnly Property IconResourceKey As String
        Get
            Return GetType(T).Name
        End Get
    End Property
End Class

Public Class ColumnGroupSectionPresenter
    Inherits ProfileSectionPresenter(Of ColumnGroupSection)

    Sub New(parent As ProfileSectionPresenter, section As ColumnGroupSection)
        MyBase.New(parent, section)

    End Sub

    Friend Overrides Function CreateContextMenu() As ProfileSectionContextMenuItem
        Dim menu = MyBase.CreateContextMenu()
        menu.Children.Add(New AddChildSectionMenuItem(Of DataColumnSection)(menu, $"{LocalizationPath}.AddColumnMenuItem"))
        Return menu
    End Function
End Class

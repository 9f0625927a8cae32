' Wraps list sections as selectable items with an Id and a display header. A material list shows
' only its name, while a general list prefixes its name with the category it sits in, joined by a
' backslash.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application


Public Class SelectedMaterialList
  Inherits SelectedSection (Of MaterialListSection)

  Friend Sub New(serviceContainer As IServiceContainer, section As MaterialListSection)
    MyBase.New(serviceContainer, section)
  End Sub

  Public ReadOnly Property Id As String
    Get
      Return Section.Id
    End Get
  End Property

  Public Overrides ReadOnly Property Header As String
    Get
      Return Section.Name
    End Get
  End Property
End Class


Public Class SelectedList
  Inherits SelectedSection (Of ListSection)

  Friend Sub New(serviceContainer As IServiceContainer, section As ListSection)
    MyBase.New(serviceContainer, section)
  End Sub


  Public ReadOnly Property Id As String
    Get
      Return Section.Id
    End Get
  End Property

  ''' <summary>
  ''' The parent is compared by reference with the root's two list containers. For example, a list
  ''' "Colors" under regular lists shows the translated regular-lists header followed by "\Colors",
  ''' and one under material lists shows "Materials\Colors".
  ''' </summary>
  Public Overrides ReadOnly Property Header As String
    Get
      If (Section.Parent Is Section.RootSection.Lists.RegularLists) Then
        Dim path = "Modes.ProfileEditorMode.ProfileSections.RootSection.ListsSection.RegularListsSection.Header"
        Dim translator = ServiceContainer.GetService (Of ITranslationProvider) ()
        Return String.Format ("{0}\{1}", translator.Translate (path), Section.Name)
      ElseIf (Section.Parent Is Section.RootSection.Lists.MaterialLists) Then
        Return String.Format("{0}\{1}", "Materials", Section.Name)
      Else
        ' Any other parent must be a DataSourceSection, or CType throws InvalidCastException.
        Return String.Format ("{0}\{1}", CType (Section.Parent, DataSourceSection).Name, Section.Name)
      End If
    End Get
  End Property
End Class

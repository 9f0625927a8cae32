' Edits a mode section with the generic property editors and replaces only the item template of
' the Icon property. That template shows each selectable icon value as a small image beside its
' display name. The image is loaded through a ResourceIconConverter from a pack URI in the user
' interface assembly. The resource path depends on the application theme: the classic or unset
' theme uses one folder, and any other theme uses a second folder whose file names carry the theme
' name.
Imports SolbeLia.ObveVik
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Public Class ModeEditorPresenter(Of T As ModeSection)
  Inherits GenericEditorPresenter(Of ModeSectionPresenter(Of T))

  Friend Sub New(section As ModeSectionPresenter(Of T), editorClosed As EditorClosedDelegate)
    MyBase.New(section, editorClosed)
  End Sub

  Private _userInterface As SelectedSectionProperty(Of UserInterfaceSection)

  Public ReadOnly Property UserInterface As SelectedSectionProperty(Of UserInterfaceSection)
    Get
      Return _userInterface
    End Get
  End Property

  Friend Overrides Function GetItemTemplate(propertyEditor As ProfileSectionPropertyEditorPresenter) As DataTemplate
    Dim template As DataTemplate

    If propertyEditor.Property.PropertyInfo.Name = NameOf(ModeSection.Icon) Then
      Dim applicationSettings = ServiceContainer.GetService(Of SolbeLia.Interfaces.Application.IApplicationSettings)()
      Dim getResourceUri As Func(Of ModeIcon, String)

      ' The branch is chosen once, when the template is built; the else lambda reads Theme again
      ' on each conversion.
      If applicationSettings.Theme = "Classic" Or String.IsNullOrEmpty(applicationSettings.Theme) Then
        getResourceUri = Function(value)
                           Dim iconName As String
                           ' UseDefaultIcon resolves to the mode's own name, and any other value
                           ' to its enum name. For example, value X gives
                           ' Resources/ModeIcons/X.32x32.png.
                           If value = ModeIcon.UseDefaultIcon Then
                             iconName = SectionPresenter.Section.ModeName
                           Else
                             iconName = value.ToString()
                           End If
                           Dim assemblyName = "SolbeLia.Wpf.ObveVik.UserInterface"
                           Dim resourceName = $"Resources/ModeIcons/{iconName}.32x32.png"

                           Return String.Format("pack://application:,,,/{0};component/{1}", assemblyName, resourceName)
                         End Function
      Else
        getResourceUri = Function(value)
                           Dim iconName As String
                           If value = ModeIcon.UseDefaultIcon Then
                             iconName = SectionPresenter.Section.ModeName
                           Else
                             iconName = value.ToString()
                           End If
                           Dim assemblyName = "SolbeLia.Wpf.ObveVik.UserInterface"
                           ' For example, theme Dark and value X give
                           ' Resources/ModeIcons2/X.32x32.Dark.png inside the pack URI.
                           Dim resourceName = $"Resources/ModeIcons2/{iconName}.32x32.{applicationSettings.Theme}.png"

                           Return String.Format("pack://application:,,,/{0};component/{1}", assemblyName, resourceName)
                         End Function
      End If


      ' Built in code with FrameworkElementFactory; each item is a MultiSelectionValueItem whose
      ' Value and DisplayName are bound below.
      template = New DataTemplate() With {
        .DataType = GetType(MultiSelectionValueItem)
      }

      Dim stackPanel As New FrameworkElementFactory(GetType(StackPanel))
      stackPanel.SetValue(System.Windows.Controls.StackPanel.OrientationProperty, Orientation.Horizontal)

      Dim displayName As New FrameworkElementFactory(GetType(TextBlock))
      displayName.SetValue(TextBlock.VerticalAlignmentProperty, VerticalAlignment.Center)
      displayName.SetValue(TextBlock.MarginProperty, New Thickness(5, 0, 0, 0))
      Dim icon As New FrameworkElementFactory(GetType(Image))
      icon.SetValue(Image.WidthProperty, 20.0)
      ' One-way: the converter turns the icon value into an image, and nothing is converted back.
      icon.SetBinding(Image.SourceProperty, New Binding("Value") With {.Converter = New ResourceIconConverter(Of ModeIcon)(getResourceUri), .Mode = BindingMode.OneWay})
      stackPanel.AppendChild(icon)
      displayName.SetBinding(TextBlock.TextProperty, New Binding("DisplayName"))
      stackPanel.AppendChild(displayName)
      template.VisualTree = stackPanel
    Else
      ' Every other property keeps the base template.
      template = MyBase.GetItemTemplate(propertyEditor)
    End If
    Return template
  End Function
End Class

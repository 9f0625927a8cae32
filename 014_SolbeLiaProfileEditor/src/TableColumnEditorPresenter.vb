' Supplies the display template for the item property of a table column editor, while every other
' property uses the inherited template.
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library
Imports SolbeLia.ProfileEditor.Settings

Public Class TableColumnEditorPresenter
    Inherits GenericEditorPresenter(Of TableColumnSectionPresenter)
    Friend Sub New(section As TableColumnSectionPresenter, editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
    End Sub

    Friend Overrides Function GetItemTemplate(propertyEditor As ProfileSectionPropertyEditorPresenter) As DataTemplate
        ' NameOf ties the match to the property name, so renaming ItemProperty keeps this branch
        ' working.
        If propertyEditor.Property.PropertyInfo.Name = NameOf(TableColumnSection.ItemProperty) Then
            Dim itemPropertyDataTemplate = New DataTemplate() With {
                .DataType = GetType(ItemProperty)
        }
            Dim itemPropertyFactory = New FrameworkElementFactory(GetType(TextBlock))
            ' The binding has no path, so the text is bound to the ItemProperty value itself and
            ' passed to a TranslateValueConverter built with the translation provider and a key
            ' pattern whose {0} placeholder receives that value.
            itemPropertyFactory.SetBinding(TextBlock.TextProperty,
                    New System.Windows.Data.Binding With {
            .Converter = New TranslateValueConverter(ServiceContainer.GetService(Of ITranslationProvider)(),
                                    "Modes.ProfileEditorMode.ProfileSections.ByType.VariableColumnSection.ItemProperty.{0}.DisplayName")
        })
            itemPropertyDataTemplate.VisualTree = itemPropertyFactory
            Return itemPropertyDataTemplate
        End If
        Return MyBase.GetItemTemplate(propertyEditor)
    End Function
End Class

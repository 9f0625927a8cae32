' Menu item that adds a material list section already holding four column child sections. The base
' class creates the section, and this override appends the columns before returning it.
Imports SolbeLia.ObveVik

Public Class AddMaterialListMenuItem
    Inherits AddChildSectionMenuItem(Of MaterialListSection)

    Sub New(parent As ProfileSectionContextMenuItem, localizationPath As String)
        MyBase.New(parent, localizationPath)
        MyBase.CanExecute = True
    End Sub

    Protected Overrides Function CreateSection(mode As ProfileEditorMode, parentSectionId As String, createdSectionId As String) As MaterialListSection
        Dim section = MyBase.CreateSection(mode, parentSectionId, createdSectionId)

        ' Columns are appended in this fixed order under the section the base created.
        section.AddChild(Of MaterialDatabaseColumnSection)().Name = "Database"
        section.AddChild(Of MaterialClassificationColumnSection)().Name = "Classification"
        section.AddChild(Of MaterialNameColumnSection)().Name = "Material Name"
        section.AddChild(Of MaterialValueColumnSection)().Name = "Material Value"

        Return section
    End Function
End Class

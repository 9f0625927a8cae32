Imports System.IO
Imports System.Threading
Imports Microsoft.Win32
Imports SolbeLia.ObveVik
Imports SolbeLia.ProfileEditor
Imports Xunit

Partial Public Class EditorJobsTests

    Private Const MaterialsVersionKey As String = "Software\SolidWorks\SolidWorks 2099"

    ''' <summary>
    ''' Registers a folder holding a copy of Steels.sldmat as the material database folder of a SolidWorks version.
    ''' </summary>
    Private Shared Function RegisterMaterialDatabase() As String
        Dim folder = Path.GetDirectoryName(CopyOfProfile("Steels.sldmat"))
        Using key = Registry.CurrentUser.CreateSubKey(MaterialsVersionKey & "\ExtReferences")
            key.SetValue("Material Database Folders", folder)
        End Using
        Return Path.Combine(folder, "Steels.sldmat")
    End Function

    ''' <summary>
    ''' Selects the section in the tree and waits until its list editor has read its table.
    ''' </summary>
    Private Shared Function ReadMaterialList(mode As ProfileEditorMode, list As MaterialListSection) As MaterialListEditorPresenter
        mode.Presenter.GotoSelectedProfileSection(list.Parent)
        mode.Presenter.GotoSelectedProfileSection(list)
        Dim editor = CType(mode.Presenter.TopLevelEditor, MaterialListEditorPresenter)
        SpinWait.SpinUntil(Function() Not editor.IsReadingTable, 20000)
        Return editor
    End Function

    <Fact>
    Public Sub MaterialListListsMaterialsOfRegisteredDatabase()
        Dim databaseFile = RegisterMaterialDatabase()
        Try
            Dim mode = OpenInEditor(CopyOfProfile("Materials.cwpx"))
            Dim list = mode.Profile.Root.AllSections.OfType(Of MaterialListSection)().Single()
            Dim editor = ReadMaterialList(mode, list)

            Assert.Equal(2099, CType(editor.RegistryDatabases.First(), SolbeLia.Library.SolidWorksMaterialDatabaseRegistryKey).Version)
            Assert.Equal(databaseFile, editor.CurrentPaths.Single())
            editor.UpdateDatabases()
            Dim database = editor.Databases.Single()
            Assert.Equal({"Supplier"}, database.CustomPropertyNames)
            database.AddToListCommand.Execute(Nothing)

            editor = ReadMaterialList(mode, list)
            Assert.True(editor.IsValid, editor.ErrorMessage)
            Dim rows = editor.DataTable.Rows.Cast(Of Global.System.Data.DataRow)().Select(Function(r) $"{r("Database")}|{r("Classification")}|{r("Material Name")}|{r("Supplier")}").ToArray()
            Assert.Equal({"Steels|Steel|Plain Carbon Steel|Acme", "Steels|Steel|Stainless Steel|"}, rows)

            File.WriteAllText(databaseFile, "<materials><classification")
            editor = ReadMaterialList(mode, list)
            Assert.False(editor.IsValid)
            Assert.NotEmpty(editor.ErrorMessage)
        Finally
            Registry.CurrentUser.DeleteSubKeyTree(MaterialsVersionKey, False)
        End Try
    End Sub

    <Fact>
    Public Sub MaterialListListsMaterialsOfADatabaseNamedWithItsFolder()
        Dim databaseFile = RegisterMaterialDatabase()
        Try
            Dim mode = OpenInEditor(CopyOfProfile("Materials.cwpx"))
            Dim list = mode.Profile.Root.AllSections.OfType(Of MaterialListSection)().Single()
            list.AddChild(Of MaterialDatabaseSection)().FileName = databaseFile

            Dim editor = ReadMaterialList(mode, list)
            Assert.True(editor.IsValid, editor.ErrorMessage)
            Assert.Equal({"Plain Carbon Steel", "Stainless Steel"}, editor.DataTable.Rows.Cast(Of Global.System.Data.DataRow)().Select(Function(r) CStr(r("Material Name"))))
        Finally
            Registry.CurrentUser.DeleteSubKeyTree(MaterialsVersionKey, False)
        End Try
    End Sub

    <Fact>
    Public Sub MaterialDatabaseAddedTwiceIsInTheListOnce()
        RegisterMaterialDatabase()
        Try
            Dim mode = OpenInEditor(CopyOfProfile("Materials.cwpx"))
            Dim list = mode.Profile.Root.AllSections.OfType(Of MaterialListSection)().Single()
            Dim editor = ReadMaterialList(mode, list)
            editor.SelectedDatabaseKey = editor.RegistryDatabases.First()
            editor.UpdateDatabases()
            Dim database = editor.Databases.Single()

            database.AddToListCommand.Execute(Nothing)
            database.AddToListCommand.Execute(Nothing)

            Assert.Equal({"Steels"}, list.FindChildren(Of MaterialDatabaseSection)().Select(Function(d) d.Name))
        Finally
            Registry.CurrentUser.DeleteSubKeyTree(MaterialsVersionKey, False)
        End Try
    End Sub

End Class

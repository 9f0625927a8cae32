Imports System.Runtime.InteropServices
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.SolidWorks.PdmEnterprise

''' <summary>
''' 020, the PDM commands and the vault wrapper over the EPDM stand-in.
''' </summary>
Public Class VaultTests

    ''' <summary>
    ''' Log in, add a file, check it in, out and in again, and fetch its first version: each step is a
    ''' PDM command run as a session runs it.
    ''' </summary>
    <Fact>
    Public Sub FileIsAddedCheckedInAndOutAndAnOlderVersionFetched()
        Using vault As New TestVault()
            Dim login As New PdmLoginCommandImplementation(New PdmLoginCommand With {.Vault = TestVault.Name, .UserName = "admin", .Password = "secret"})
            TestVault.Execute(login)
            Assert.Equal("Ann Admin", login.Vault.LoggedInUser().FullName)

            Dim target = Path.Combine(vault.Root, "Parts", "bracket.sldprt")
            TestVault.Execute(New PdmAddFileCommandImplementation(New PdmAddFileCommand With {.Vault = TestVault.Name, .SourcePath = vault.WriteSource("bracket.sldprt", "first"), .PdmPath = target}))
            TestVault.Execute(New PdmCheckInFileCommandImplementation(New PdmCheckInFileCommand With {.Vault = TestVault.Name, .PdmPath = target, .Comment = "one"}))
            TestVault.Execute(New PdmCheckOutFileCommandImplementation(New PdmCheckOutFileCommand With {.Vault = TestVault.Name, .PdmPath = target}))
            IO.File.WriteAllText(target, "second")
            TestVault.Execute(New PdmCheckInFileCommandImplementation(New PdmCheckInFileCommand With {.Vault = TestVault.Name, .PdmPath = target, .Comment = "two"}))
            TestVault.Execute(New PdmGetFileVersionCopyCommandImplementation(New PdmGetFileVersionCopyCommand With {.Vault = TestVault.Name, .PdmPath = target, .Version = 1}))

            Assert.Equal("first", IO.File.ReadAllText(target))
            Dim file = login.Vault.GetFile(target)
            Assert.False(file.IsLocked)
            Assert.Equal(2, file.LatestVersion)
            Assert.Equal(1, file.LocalVersion)
            Assert.Equal({"one", "two"}, file.VersionHistory.Select(Function(v) v.Reference.Comment))
        End Using
    End Sub

    ''' <summary>
    ''' A source folder's files that match the filters are added, its subfolders' files to the same
    ''' subfolders, and all of them checked in with one command.
    ''' </summary>
    <Fact>
    Public Sub FolderOfFilesIsAddedAndCheckedIn()
        Using vault As New TestVault()
            vault.WriteSource("a.sldprt", "a")
            vault.WriteSource("readme.txt", "-")
            Dim source = Path.GetDirectoryName(vault.WriteSource(Path.Combine("sub", "b.sldprt"), "b"))
            source = Path.GetDirectoryName(source)
            Dim target = Path.Combine(vault.Root, "Imported")

            TestVault.Execute(New PdmAddFilesCommandImplementation(New PdmAddFilesCommand With {
                .Vault = TestVault.Name, .SourcePath = source, .PdmPath = target, .IncludeSubfolders = True, .Filters = {"*.sldprt"}}))
            TestVault.Execute(New PdmCheckInFilesCommandImplementation(New PdmCheckInFilesCommand With {
                .Vault = TestVault.Name, .PdmPath = target, .IncludeSubfolders = True, .Comment = "import"}))

            Dim connection As New VaultConnection(TestVault.Name, True, Nothing, Nothing)
            connection.OpenConnection()
            Dim a = connection.Vault.GetFile(Path.Combine(target, "a.sldprt"))
            Dim b = connection.Vault.GetFile(Path.Combine(target, "sub", "b.sldprt"))
            Assert.Equal({1, 1}, {a.LatestVersion, b.LatestVersion})
            Assert.False(a.IsLocked OrElse b.IsLocked)
            Assert.Throws(Of SolbeLia.SolidWorks.PdmEnterprise.FileNotFoundException)(Function() connection.Vault.GetFile(Path.Combine(target, "readme.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub LoginWithAWrongPasswordIsRefused()
        Using vault As New TestVault()
            Dim login As New PdmLoginCommandImplementation(New PdmLoginCommand With {.Vault = TestVault.Name, .UserName = "admin", .Password = "wrong"})

            Assert.Throws(Of COMException)(Sub() TestVault.Execute(login))
            Assert.False(login.Vault.Vault15.IsLoggedIn)
        End Using
    End Sub

    ''' <summary>
    ''' A file command on a path the vault doesn't hold fails with the vault's FileNotFoundException.
    ''' </summary>
    <Fact>
    Public Sub CheckingOutAFileTheVaultLacksFails()
        Using vault As New TestVault()
            Dim missing = Path.Combine(vault.Root, "nothing.sldprt")

            Dim e = Assert.Throws(Of SolbeLia.SolidWorks.PdmEnterprise.FileNotFoundException)(
                Sub() TestVault.Execute(New PdmCheckOutFileCommandImplementation(New PdmCheckOutFileCommand With {.Vault = TestVault.Name, .PdmPath = missing})))
            Assert.Equal(missing, e.FileName)
        End Using
    End Sub

    ''' <summary>
    ''' Create a folder, run a template on it, and set its card values, dropping the names the vault
    ''' doesn't know.
    ''' </summary>
    <Fact>
    Public Sub FolderIsCreatedAndItsTemplateAndVariablesApplied()
        Using vault As New TestVault()
            Dim folderPath = Path.Combine(vault.Root, "Projects", "P1")
            TestVault.Execute(New PdmCreateFolderCommandImplementation(New PdmCreateFolderCommand With {.Vault = TestVault.Name, .PdmPath = folderPath}))
            TestVault.Execute(New PdmExecuteTemplateCommandImplementation(New PdmExecuteTemplateCommand With {.Vault = TestVault.Name, .PdmPath = folderPath, .TemplateName = "NEW PROJECT"}))
            Dim connection As New VaultConnection(TestVault.Name, True, Nothing, Nothing)
            connection.OpenConnection()
            Dim folder = connection.Vault.GetFolder(folderPath)
            Assert.Equal("P-1", folder.GetVariableValue(connection.Vault.GetVariable("Project")))
            Assert.Equal({"CAD"}, folder.Folders.Select(Function(f) f.Name))

            Dim values As New Dictionary(Of String, String) From {{"Project", "P-2"}, {"Colour", "red"}}
            TestVault.Execute(New PdmSetFolderVariablesCommandImplementation(New PdmSetFolderVariablesCommand With {.Vault = TestVault.Name, .PdmPath = folderPath, .Variables = values}))

            Assert.True(Directory.Exists(Path.Combine(folderPath, "CAD", "Parts")))
            Assert.Equal("P-2", connection.Vault.GetFolder(folderPath).GetVariableValue(connection.Vault.GetVariable("Project")))
        End Using
    End Sub

    ''' <summary>
    ''' One value goes to the model configuration "@", a set of values to every configuration; reading
    ''' them back gives a row per variable with a column per configuration, "@" first.
    ''' </summary>
    <Fact>
    Public Sub FileVariablesAreWrittenAndReadPerConfiguration()
        Dim plate = TestVault.FileElement(50, "plate.sldprt")
        plate.Add(<Configuration name="Default"/>, <Configuration name="@"/>)
        Using vault As New TestVault(plate)
            Dim platePath = Path.Combine(vault.Root, "plate.sldprt")
            IO.File.WriteAllText(platePath, "plate")
            TestVault.Execute(New PdmSetFileVariableCommandImplementation(New PdmSetFileVariableCommand With {.Vault = TestVault.Name, .PdmPath = platePath, .VariableName = "Description", .VariableValue = "Plate"}))
            Dim values As New Dictionary(Of String, String) From {{"Number", "N-7"}, {"Colour", "red"}}
            TestVault.Execute(New PdmSetFileVariablesCommandImplementation(New PdmSetFileVariablesCommand With {.Vault = TestVault.Name, .PdmPath = platePath, .Variables = values}))
            Dim read As New PdmGetFileVariablesCommand With {.Vault = TestVault.Name, .PdmPath = platePath}

            TestVault.Execute(New PdmGetFileVariablesCommandImplementation(read))

            Assert.Equal({"Variable", "@", "Default"}, read.Rows(0))
            Assert.Equal({"Description", "Plate", ""}, read.Rows(1))
            Assert.Equal({"Number", "N-7", "N-7"}, read.Rows(2))
            Assert.Equal(3, read.Rows.Count)
        End Using
    End Sub

    ''' <summary>
    ''' The serial number generator is found without regard to case and counts on; an unknown one leaves
    ''' the command's number unset.
    ''' </summary>
    <Fact>
    Public Sub NextNumberComesFromTheVaultsSerialNumberGenerator()
        Using vault As New TestVault()
            Dim first As New PdmGetNextNumberCommand With {.Vault = TestVault.Name, .NumberGeneratorName = "parts"}
            Dim second As New PdmGetNextNumberCommand With {.Vault = TestVault.Name, .NumberGeneratorName = "Parts"}
            Dim unknown As New PdmGetNextNumberCommand With {.Vault = TestVault.Name, .NumberGeneratorName = "Drawings"}

            TestVault.Execute(New PdmGetNextNumberCommandImplementation(first))
            TestVault.Execute(New PdmGetNextNumberCommandImplementation(second))
            TestVault.Execute(New PdmGetNextNumberCommandImplementation(unknown))

            Assert.Equal("'PN-00042", first.NewNumber)
            Assert.Equal("'PN-00043", second.NewNumber)
            Assert.Null(unknown.NewNumber)
        End Using
    End Sub

    ''' <summary>
    ''' Project P-1 and (material containing "steel" or equal to "Brass"): the tree of conditions is
    ''' handed to the vault's search as nested AND and OR groups.
    ''' </summary>
    <Fact>
    Public Sub SearchFollowsATreeOfVariableConditions()
        Using vault As New TestVault(TestVault.FileElement(51, "a.sldprt", "Project=P-1", "Material=Stainless steel"),
                                     TestVault.FileElement(52, "b.sldprt", "Project=P-1", "Material=Aluminium"),
                                     TestVault.FileElement(53, "c.sldprt", "Project=P-2", "Material=Steel"),
                                     TestVault.FileElement(54, "d.sldprt", "Project=P-1", "Material=Brass"))
            Dim connection As New VaultConnection(TestVault.Name, True, Nothing, Nothing)
            connection.OpenConnection()
            Dim material As New PdmSearchBooleanOperator With {.Type = PdmSearchBooleanOperatorType.Or}
            material.Variables.Add(New PdmSearchBooleanOperatorVariable With {.Name = "Material", .Value = "steel", .ComparisonType = EPDM.Interop.epdm.EdmVarOp.EdmVarOp_Contain})
            material.Variables.Add(New PdmSearchBooleanOperatorVariable With {.Name = "Material", .Value = "Brass", .ComparisonType = EPDM.Interop.epdm.EdmVarOp.EdmVarOp_Equal})
            Dim root As New PdmSearchBooleanOperator
            root.Variables.Add(New PdmSearchBooleanOperatorVariable With {.Name = "Project", .Value = "P-1", .ComparisonType = EPDM.Interop.epdm.EdmVarOp.EdmVarOp_Equal})
            root.ChildOperators.Add(material)

            Dim results = New Search2(connection.Vault) With {.FindFiles = True, .Variables = root}.Execute()

            Assert.Equal({"a.sldprt", "d.sldprt"}, results.Select(Function(r) r.Name).OrderBy(Function(n) n))
            Assert.All(results, Sub(r) Assert.True(r.IsFile))
        End Using
    End Sub

    ''' <summary>
    ''' The same tree given to the search command as rows, the conditions two blank cells deep under
    ''' AND and OR: none of them is lost.
    ''' </summary>
    <Fact>
    Public Sub SearchCommandReadsConditionsNestedTwoLevelsDeep()
        Using vault As New TestVault(TestVault.FileElement(51, "a.sldprt", "Project=P-1", "Material=Stainless steel"),
                                     TestVault.FileElement(52, "b.sldprt", "Project=P-1", "Material=Aluminium"),
                                     TestVault.FileElement(54, "d.sldprt", "Project=P-1", "Material=Brass"))
            Dim rows = {"AND", ",OR", ",,Material,Text contains,steel", ",,Material,Equal,Brass"}.Select(Function(r) r.Split(","c)).ToList()
            Dim search As New PdmSearchCommand With {.Vault = TestVault.Name, .FindFiles = True, .Variables = rows}

            TestVault.Execute(New PdmSearchCommandImplementation(search))

            Assert.Equal({"a.sldprt", "d.sldprt"}, search.SearchResults.Select(Function(r) r(0)).OrderBy(Function(n) n))
        End Using
    End Sub

    ''' <summary>
    ''' The assembly's BOM computed from the vault and the BOM saved from the CAD system are compared row
    ''' by row; a row that differs gives the reasons of the rules it breaks.
    ''' </summary>
    <Fact>
    Public Sub VaultBomIsComparedWithTheCadBomRowByRow()
        Dim assembly = TestVault.FileElement(60, "frame.sldasm")
        assembly.Add(<Version no="1" date="2024-05-01T10:00:00Z" comment="" user="2"><Ref file="61" folder="1" version="0"/><Ref file="62" folder="1" version="0"/></Version>)
        Using vault As New TestVault(assembly,
                                     TestVault.FileElement(61, "leg.sldprt", "Number=N-1", "Description=Leg"),
                                     TestVault.FileElement(62, "top.sldprt", "Number=N-2", "Description=Top plate"),
                                     <BomLayout id="70" name="Parts"><Column id="1" caption="Number" variable="11"/><Column id="2" caption="Description" variable="10"/></BomLayout>,
                                     <Bom id="71" name="frame.sldasm: Cad" file="60"><Version no="1" date="2024-05-01T10:00:00Z" comment="">
                                         <Column id="1" caption="Number" variable="11"/><Column id="2" caption="Description" variable="10"/>
                                         <Row level="1" path="leg.sldprt"><Cell column="1" value="N-1"/><Cell column="2" value="leg"/></Row>
                                         <Row level="1" path="top.sldprt"><Cell column="1" value="N-2"/><Cell column="2" value="Top"/></Row>
                                     </Version></Bom>)
            Dim connection As New VaultConnection(TestVault.Name, True, Nothing, Nothing)
            connection.OpenConnection()
            Dim frame = connection.Vault.GetFile(Path.Combine(vault.Root, "frame.sldasm"))
            Dim rules As New List(Of ComparisonRule) From {New ComparisonRule("Number", "Number differs"), New ComparisonRule("Description", "Description differs")}

            Dim vaultBom = frame.GetComputedBom(0, "Parts", "@", False, False)
            Dim cadBom = frame.GetDerivedBom("Cad")

            Assert.Equal({"Number", "Description"}, vaultBom.ColumnNames)
            Assert.Equal(2, vaultBom.Rows.Count)
            Assert.True(vaultBom.Rows(0).IsEqual(cadBom.Rows(0), rules))
            Assert.False(vaultBom.Rows(1).IsEqual(cadBom.Rows(1), rules))
            Assert.Equal("Description differs" & Environment.NewLine, vaultBom.Rows(1).GetReasons(cadBom.Rows(1), rules))
        End Using
    End Sub

    ''' <summary>
    ''' The local views are listed, and a path below a view's folder (not merely starting with its name)
    ''' is found in that vault.
    ''' </summary>
    <Fact>
    Public Sub VaultViewsAreListedAndTheVaultOfAPathFound()
        Using vault As New TestVault()
            Dim service As New VaultService()

            Assert.True(service.IsAvailable)
            Assert.Equal(vault.Root, service.GetView("testvault").VaultPath)
            Assert.Equal(TestVault.Name, VaultConnection.GetVaultNameFromPath(Path.Combine(vault.Root, "Parts", "a.sldprt")))
            Assert.Throws(Of VaultViewNotFoundException)(Function() VaultConnection.GetVaultNameFromPath(vault.Root & "2" & Path.DirectorySeparatorChar & "a.sldprt"))
        End Using
    End Sub

End Class

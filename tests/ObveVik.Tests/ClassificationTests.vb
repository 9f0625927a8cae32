Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.ObveVik
Imports Xunit

Public Class ClassificationTests

    ''' <summary>
    ''' A document as the classification rules see it (the selection a BOM row gives them).
    ''' </summary>
    Private Class DocumentSelection
        Implements ISelection

        Public Sub New(fullPath As String, classification As ClassificationBitmask)
            Me.FullPath = fullPath
            Me.Classification = classification
        End Sub

        Public ReadOnly Property FullPath As String Implements ISelection.FullPath
        Public ReadOnly Property Classification As ClassificationBitmask Implements ISelection.Classification

        Public ReadOnly Property Name As String Implements ISelection.Name
            Get
                Return IO.Path.GetFileName(FullPath)
            End Get
        End Property

        Public ReadOnly Property IsRoot As Boolean = True Implements ISelection.IsRoot
        Default Public Property VariableValue(variableRef As String) As String Implements ISelection.VariableValue
            Get
                Return Nothing
            End Get
            Set(value As String)
            End Set
        End Property
        Public ReadOnly Property HasVariable(variableRef As String) As Boolean Implements ISelection.HasVariable
            Get
                Return False
            End Get
        End Property
        Public ReadOnly Property IsPart As Boolean Implements ISelection.IsPart
            Get
                Return (Classification And ClassificationBitmask.Part) <> 0
            End Get
        End Property
        Public ReadOnly Property IsAssembly As Boolean Implements ISelection.IsAssembly
        Public ReadOnly Property IsDrawing As Boolean Implements ISelection.IsDrawing
            Get
                Return (Classification And ClassificationBitmask.Drawing) <> 0
            End Get
        End Property
        Public ReadOnly Property IsCutListItem As Boolean Implements ISelection.IsCutListItem
        Public ReadOnly Property IsWeldmentCutListItem As Boolean Implements ISelection.IsWeldmentCutListItem
        Public ReadOnly Property IsWeldmentPart As Boolean Implements ISelection.IsWeldmentPart
        Public ReadOnly Property IsSheetMetalCutListItem As Boolean Implements ISelection.IsSheetMetalCutListItem
        Public ReadOnly Property IsSheetMetalPart As Boolean Implements ISelection.IsSheetMetalPart
        Public ReadOnly Property IsMirrorPart As Boolean Implements ISelection.IsMirrorPart
        Public ReadOnly Property IsReferencingOtherPart As Boolean Implements ISelection.IsReferencingOtherPart
        Public ReadOnly Property IsExternallySavedCutListItem As Boolean Implements ISelection.IsExternallySavedCutListItem
        Public ReadOnly Property IsItem As Boolean Implements ISelection.IsItem
        Public ReadOnly Property DocumentType As DocumentType Implements ISelection.DocumentType
        Public ReadOnly Property Parent As ISelection Implements ISelection.Parent
    End Class

    Private Const PartBits As ClassificationBitmask = ClassificationBitmask.Document Or ClassificationBitmask.Model Or ClassificationBitmask.Part Or ClassificationBitmask.RegularPart
    Private Const DrawingBits As ClassificationBitmask = ClassificationBitmask.Document Or ClassificationBitmask.Drawing

    Private Shared ReadOnly PurchasedFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), "Purchased")

    Private Shared Function ClassifyWith(selection As ISelection, Optional profile As String = Nothing) As String()
        Environment.SetEnvironmentVariable("OBVEVIK_PURCHASED_PARTS", PurchasedFolder)
        Dim app = ProfileTests.CreateApplication()
        app.ActivateProfile(If(profile, ProfileTests.DataFile("Classification.cwpx")), False, False)
        Dim mode = app.Profile.Root.Modes.FindChildren(Of PropertiesModeSection)().Single()
        Return mode.GetClassifications().FindChildren(Of ClassificationSection)().
            Where(Function(c) c.AppliesTo(selection, ClassificationSectionBase.DummyLogger.Instance)).
            Select(Function(c) c.Name).ToArray()
    End Function

    <Fact>
    Public Sub Classifications_SortPartsByTheirFolder()
        Assert.Equal({"Purchased"}, ClassifyWith(New DocumentSelection(IO.Path.Combine(PurchasedFolder, "Bolt.sldprt"), PartBits)))
        Assert.Equal({"Made"}, ClassifyWith(New DocumentSelection(IO.Path.Combine(IO.Path.GetTempPath(), "Machined", "Bracket.sldprt"), PartBits)))
    End Sub

    <Fact>
    Public Sub Classifications_OfPartsLeaveADrawingOut()
        Assert.Empty(ClassifyWith(New DocumentSelection(IO.Path.Combine(PurchasedFolder, "Bolt.slddrw"), DrawingBits)))
    End Sub

    ''' <summary>
    ''' The sample profile changed as given, in a file of its own.
    ''' </summary>
    Private Shared Function ChangedProfile(oldText As String, newText As String) As String
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), $"Classification-{Guid.NewGuid():N}.cwpx")
        IO.File.WriteAllText(file, IO.File.ReadAllText(ProfileTests.DataFile("Classification.cwpx")).Replace(oldText, newText))
        Return file
    End Function

    <Fact>
    Public Sub Classifications_LeaveOutOneThatHasNoRules()
        Dim profile = ChangedProfile("</cw:Feature>",
            "<cw:CreateSectionFeature Id=""12000000-0000-0000-0000-000000000008"" SectionTypeName=""ClassificationSection"" ParentRef=""Parts@Classifications@12000000-0000-0000-0000-000000001001"" Index=""3"">
               <cw:Classification Id=""12000000-0000-0000-0000-000000001008"" Name=""Unsorted"" />
             </cw:CreateSectionFeature></cw:Feature>")
        Assert.Equal({"Purchased"}, ClassifyWith(New DocumentSelection(IO.Path.Combine(PurchasedFolder, "Bolt.sldprt"), PartBits), profile))
    End Sub

    ''' <summary>
    ''' A rule that an older profile holds inside its classification is edited and the profile saved.
    ''' </summary>
    <Fact>
    Public Sub Classifications_SaveTheEditOfARuleHeldInItsClassification()
        Dim profile = ChangedProfile("Name=""Purchased"" />",
            "Name=""Purchased""><cw:Rules><cw:DirectoryNameRule Id=""12000000-0000-0000-0000-000000001009"" DirectoryName=""Nowhere"" /></cw:Rules></cw:Classification>")
        Dim bought = IO.Path.Combine(IO.Path.GetTempPath(), "Bought")
        Dim app = ProfileTests.CreateApplication()
        app.ActivateProfile(profile, False, False)
        app.Profile.Root.FindChildren(Of DirectoryRuleSection)().Single(Function(r) r.DirectoryName = "Nowhere").DirectoryName = bought
        app.Profile.Save()

        Assert.Equal({"Purchased"}, ClassifyWith(New DocumentSelection(IO.Path.Combine(bought, "Nut.sldprt"), PartBits), profile))
    End Sub

End Class

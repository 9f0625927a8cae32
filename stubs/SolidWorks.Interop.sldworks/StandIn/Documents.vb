' Stands in for the part, assembly and drawing documents behind SolidWorks.Interop.sldworks.PartDoc,
' AssemblyDoc and DrawingDoc: materials, components and sheets that the code sets, kept in the file.
Imports System.IO
Imports System.Xml.Linq

Namespace SolidWorks.Interop.sldworks

    Friend Class PartDocument
        Inherits ModelDocument
        Implements PartDoc


        Public Sub New(app As SldWorks)
            MyBase.New(app, 1)
        End Sub

        Public Overrides Function GetBendState() As Integer
            Return If(FeatureItem.All(Features).Any(Function(f) f.TypeName = "SheetMetal"), 3, 0)
        End Function

        Public Function ExportToDWG2(FilePath As String, ModelName As String, Action As Integer, ExportToSingleFile As Boolean, Alignment As Object, IsXDirFlipped As Boolean, IsYDirFlipped As Boolean, SheetMetalOptions As Integer, Views As Object) As Boolean Implements IPartDoc.ExportToDWG2
            Dim errors As Integer
            Return SaveTo(FilePath, 2, errors)
        End Function

        Public Function FeatureByName(Name As String) As Object Implements IPartDoc.FeatureByName
            Return FeatureItem.Find(Features, Name)
        End Function

        Public Function GetMaterialPropertyName(ByRef Database As String) As String Implements IPartDoc.GetMaterialPropertyName
            Return GetMaterialPropertyName2(ActiveConfig.Name, Database)
        End Function

        Public Function GetMaterialPropertyName2(ConfigName As String, ByRef Database As String) As String Implements IPartDoc.GetMaterialPropertyName2
            Dim configuration = FindConfiguration(ConfigName)
            If configuration Is Nothing Then Return String.Empty
            Database = configuration.MaterialDatabase
            Return configuration.Material
        End Function

        Public Function IsWeldment() As Boolean Implements IPartDoc.IsWeldment
            Return FeatureItem.All(Features).Any(Function(f) f.TypeName = "WeldmentFeature")
        End Function

        Public Function SaveToFile3(FileName As String, SaveOptions As Integer, CreateSaveAsOptions As Integer, OverrideDefaultTransforms As Boolean, NameOfTransformTo As String, ByRef Errors As Integer, ByRef Warnings As Integer) As Boolean Implements IPartDoc.SaveToFile3
            Warnings = 0
            Return SaveTo(FileName, SaveOptions Or 2, Errors)
        End Function

        Public Sub SetMaterialPropertyName(Database As String, Name As String) Implements IPartDoc.SetMaterialPropertyName
            SetMaterialPropertyName2(ActiveConfig.Name, Database, Name)
        End Sub

        Public Sub SetMaterialPropertyName2(ConfigName As String, Database As String, Name As String) Implements IPartDoc.SetMaterialPropertyName2
            Dim configurations = If(String.IsNullOrEmpty(ConfigName), Me.Configurations.ToList(), Me.Configurations.Where(Function(c) String.Equals(c.Name, ConfigName, StringComparison.OrdinalIgnoreCase)).ToList())
            For Each c In configurations
                c.Material = If(Name, String.Empty)
                c.MaterialDatabase = If(Database, String.Empty)
            Next
            MarkDirty()
        End Sub
    End Class

    Friend Class AssemblyDocument
        Inherits ModelDocument
        Implements AssemblyDoc

        Friend ReadOnly Components As New List(Of ComponentItem)


        Public Sub New(app As SldWorks)
            MyBase.New(app, 2)
        End Sub

        Protected Overrides Sub ReadContent(root As XElement)
            ' The Document Manager stand-in's form keeps the components in their configuration.
            For Each e In root.Elements("Component").Concat(root.Elements("Configuration").Where(Function(c) CStr(c.Attribute("name")) = CStr(root.Attribute("activeConfiguration"))).Elements("Component"))
                Components.Add(ComponentItem.FromXml(Me, Nothing, e))
            Next
        End Sub

        Protected Overrides Sub WriteContent(root As XElement)
            For Each c In Components
                root.Add(c.ToXml())
            Next
        End Sub

        Protected Overrides Sub ClearContent()
            Components.Clear()
        End Sub

        Friend Overrides Function ReplaceReference(oldPath As String, newPath As String) As Boolean
            Dim replaced = False
            For Each c In Components.Where(Function(x) String.Equals(x.PathName, oldPath, StringComparison.OrdinalIgnoreCase))
                c.PathName = newPath
                replaced = True
            Next
            Return replaced
        End Function

        Friend Function UniqueName(fileName As String) As String
            Dim baseName = Path.GetFileNameWithoutExtension(fileName)
            Dim n = 1
            While Components.Any(Function(c) String.Equals(c.Name2, baseName & "-" & n, StringComparison.OrdinalIgnoreCase))
                n += 1
            End While
            Return baseName & "-" & n
        End Function

        Friend Function SelectedComponents() As List(Of ComponentItem)
            Return Selection.Objects.OfType(Of ComponentItem)().ToList()
        End Function

        Public Function AddComponent5(CompName As String, ConfigOption As Integer, NewConfigName As String, UseConfigForPartReferences As Boolean, ExistingConfigName As String, X As Double, Y As Double, Z As Double) As Component2 Implements IAssemblyDoc.AddComponent5
            Dim open = App.Find(CompName)
            Dim fileName = If(open IsNot Nothing, open.GetPathName(), CompName)
            If String.IsNullOrEmpty(fileName) OrElse Not File.Exists(fileName) Then Return Nothing
            Dim configuration = If(open IsNot Nothing, open.ActiveConfig.Name, "Default")
            If ConfigOption = 0 AndAlso Not String.IsNullOrEmpty(ExistingConfigName) Then configuration = ExistingConfigName
            Dim component As New ComponentItem(Me, Nothing) With {.PathName = fileName, .ReferencedConfiguration = configuration, .Name2 = UniqueName(fileName)}
            Components.Add(component)
            MarkDirty()
            Return component
        End Function

        Public Function AddMate3(MateTypeFromEnum As Integer, AlignFromEnum As Integer, Flip As Boolean, Distance As Double, DistanceAbsUpperLimit As Double, DistanceAbsLowerLimit As Double, GearRatioNumerator As Double, GearRatioDenominator As Double, Angle As Double, AngleAbsUpperLimit As Double, AngleAbsLowerLimit As Double, ForPositioningOnly As Boolean, ByRef ErrorStatus As Integer) As Mate2 Implements IAssemblyDoc.AddMate3
            If Selection.Count < 2 Then
                ErrorStatus = 4
                Return Nothing
            End If
            ErrorStatus = 1
            Features.Add(New FeatureItem(Me, Nothing, "Mate" & (FeatureItem.All(Features).Count(Function(f) f.TypeName = "MateGroup") + 1), "MateGroup"))
            MarkDirty()
            Return New MateItem()
        End Function

        Public Function CompConfigProperties4(Suppression As Integer, Solving As Integer, Visibility As Boolean, FeatureDetails As Boolean, ConfigName As String, ExcludeFromBOM As Boolean) As Boolean Implements IAssemblyDoc.CompConfigProperties4
            Dim selected = SelectedComponents()
            For Each c In selected
                c.Suppression = Suppression
                c.Solving = Solving
                c.Visible = If(Visibility, 1, 0)
                c.ExcludeFromBOM = ExcludeFromBOM
            Next
            If selected.Count > 0 Then MarkDirty()
            Return selected.Count > 0
        End Function

        Public Function DeleteSelections(Options As Integer) As Boolean Implements IAssemblyDoc.DeleteSelections
            Return DeleteSelected()
        End Function

        Friend Overrides Function DeleteSelected() As Boolean
            Dim selected = SelectedComponents()
            Dim deleted = False
            For Each c In selected
                deleted = c.Remove() Or deleted
            Next
            Return MyBase.DeleteSelected() Or deleted
        End Function

        Friend Overrides Function SetSelectedSuppression(suppress As Boolean) As Boolean
            Dim selected = SelectedComponents()
            For Each c In selected
                c.Suppression = If(suppress, 0, 3)
            Next
            Return MyBase.SetSelectedSuppression(suppress) Or selected.Count > 0
        End Function

        Public Function FeatureByName(Name As String) As Object Implements IAssemblyDoc.FeatureByName
            Return FeatureItem.Find(Features, Name)
        End Function

        Public Function GetComponentByName(CompName As String) As Component2 Implements IAssemblyDoc.GetComponentByName
            Return AllComponents().FirstOrDefault(Function(c) String.Equals(c.Name2, CompName, StringComparison.OrdinalIgnoreCase))
        End Function

        Friend Function AllComponents() As IEnumerable(Of ComponentItem)
            Return Components.SelectMany(Function(c) c.SelfAndDescendants())
        End Function

        Public Function GetComponents(ToplevelOnly As Boolean) As Object Implements IAssemblyDoc.GetComponents
            Dim list = If(ToplevelOnly, Components, AllComponents().ToList())
            Return list.Cast(Of Object).ToArray()
        End Function

        Public Function GetEditTarget() As Object Implements IAssemblyDoc.GetEditTarget
            Return Me
        End Function

        Public Function GetLightWeightComponentCount() As Integer Implements IAssemblyDoc.GetLightWeightComponentCount
            Return AllComponents().Count(Function(c) c.Suppression = 1 OrElse c.Suppression = 4)
        End Function

        Public Function ReplaceComponents(FileName As String, ConfigName As String, ReplaceAllInstance As Boolean, ReAttachMates As Boolean) As Boolean Implements IAssemblyDoc.ReplaceComponents
            If Not File.Exists(FileName) Then Return False
            Dim selected = SelectedComponents()
            If selected.Count = 0 Then Return False
            Dim targets = If(ReplaceAllInstance, Components.Where(Function(c) selected.Any(Function(s) String.Equals(s.PathName, c.PathName, StringComparison.OrdinalIgnoreCase))).ToList(), selected)
            For Each c In targets
                c.PathName = FileName
                If Not String.IsNullOrEmpty(ConfigName) Then c.ReferencedConfiguration = ConfigName
                c.Name2 = UniqueName(FileName)
            Next
            MarkDirty()
            Return True
        End Function

        Public Function ResolveAllLightWeightComponents(WarnUser As Boolean) As Integer Implements IAssemblyDoc.ResolveAllLightWeightComponents
            For Each c In AllComponents().Where(Function(x) x.Suppression = 1 OrElse x.Suppression = 4)
                c.Suppression = 3
            Next
            Return 0
        End Function

        Public Function ResolveAllLightweight() As Boolean Implements IAssemblyDoc.ResolveAllLightweight
            ResolveAllLightWeightComponents(False)
            Return True
        End Function
    End Class

    Friend Class DrawingDocument
        Inherits ModelDocument
        Implements DrawingDoc

        Friend ReadOnly Sheets As New List(Of SheetItem)
        Friend CurrentSheet As SheetItem


        Public Sub New(app As SldWorks)
            MyBase.New(app, 3)
            ClearContent()
        End Sub

        Protected Overrides Sub ClearContent()
            Sheets.Clear()
            CurrentSheet = New SheetItem(Me, "Sheet1")
            Sheets.Add(CurrentSheet)
        End Sub

        Protected Overrides Sub ReadContent(root As XElement)
            If root.Elements("Sheet").Any() Then Sheets.Clear()
            For Each e In root.Elements("Sheet")
                Dim sheet = SheetItem.FromXml(Me, e)
                Sheets.Add(sheet)
                If CStr(e.Attribute("current")) = "true" Then CurrentSheet = sheet
            Next
            If Not Sheets.Contains(CurrentSheet) Then CurrentSheet = Sheets(0)
        End Sub

        Protected Overrides Sub WriteContent(root As XElement)
            For Each s In Sheets
                Dim e = s.ToXml()
                If s Is CurrentSheet Then e.SetAttributeValue("current", "true")
                root.Add(e)
            Next
        End Sub

        Friend Overrides Function ReplaceReference(oldPath As String, newPath As String) As Boolean
            Dim replaced = False
            For Each v In Sheets.SelectMany(Function(s) s.Views).Where(Function(x) String.Equals(x.ModelPath, oldPath, StringComparison.OrdinalIgnoreCase))
                v.ModelPath = newPath
                replaced = True
            Next
            Return replaced
        End Function

        Public Overrides Function GetFirstAnnotation2() As Object
            Return CurrentSheet.SheetView.GetFirstAnnotation3()
        End Function

        Public Function ActivateSheet(Name As String) As Boolean Implements IDrawingDoc.ActivateSheet
            Dim sheet = Sheets.FirstOrDefault(Function(s) String.Equals(s.GetName(), Name, StringComparison.OrdinalIgnoreCase))
            If sheet Is Nothing Then Return False
            CurrentSheet = sheet
            Return True
        End Function

        Public Function GetCurrentSheet() As Object Implements IDrawingDoc.GetCurrentSheet
            Return CurrentSheet
        End Function

        Public Function GetFirstView() As Object Implements IDrawingDoc.GetFirstView
            Return CurrentSheet.SheetView
        End Function

        Public Function GetSheetNames() As Object Implements IDrawingDoc.GetSheetNames
            Return Sheets.Select(Function(s) s.GetName()).ToArray()
        End Function

        Public Function GetViews() As Object Implements IDrawingDoc.GetViews
            Return Sheets.Select(Function(s) CObj(New Object() {s.SheetView}.Concat(s.Views).ToArray())).ToArray()
        End Function

        Public Function SetupSheet3(Name As String, PaperSize As Integer, TemplateIn As Integer, Scale1 As Double, Scale2 As Double, FirstAngle As Boolean, TemplateName As String, Width As Double, Height As Double) As Boolean Implements IDrawingDoc.SetupSheet3
            Dim sheet = Sheets.FirstOrDefault(Function(s) String.Equals(s.GetName(), Name, StringComparison.OrdinalIgnoreCase))
            If sheet Is Nothing Then Return False
            sheet.Setup(PaperSize, TemplateIn, Scale1, Scale2, FirstAngle, TemplateName, Width, Height)
            MarkDirty()
            Return True
        End Function

        Public Function Sheet(Name As String) As Sheet Implements IDrawingDoc.Sheet
            Return Sheets.FirstOrDefault(Function(s) String.Equals(s.GetName(), Name, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

End Namespace

' Stands in for SolidWorks.Interop.sldworks.ModelDocExtension and SelectionMgr: saving under other names,
' document preferences by option, selection by name and persistent references of a document's objects.
Imports System.IO

Namespace SolidWorks.Interop.sldworks

    Friend Class ExtensionItem
        Implements ModelDocExtension

        Private ReadOnly _document As ModelDocument

        Friend Sub New(document As ModelDocument)
            _document = document
        End Sub

        Public Function AddDisplayStateSpecificRenderMaterial(RenderMaterial As Object, DisplayStateOption As Integer, DisplayStateNames As Object, ByRef Id1 As Integer, ByRef Id2 As Integer) As Boolean Implements IModelDocExtension.AddDisplayStateSpecificRenderMaterial
            Dim material = TryCast(RenderMaterial, RenderMaterialItem)
            If material Is Nothing OrElse Not File.Exists(material.FileName) Then Return False
            _document.MarkDirty()
            Return True
        End Function

        Public Function AlignDimensions(AlignType As Integer, Spacing As Double) As Boolean Implements IModelDocExtension.AlignDimensions
            Return _document.Selection.Count > 0
        End Function

        Public Function CreateMassProperty2() As Object Implements IModelDocExtension.CreateMassProperty2
            Return New MassPropertyItem(_document)
        End Function

        Public Function CreateRenderMaterial(FileName As String) As RenderMaterial Implements IModelDocExtension.CreateRenderMaterial
            Return New RenderMaterialItem(FileName)
        End Function

        Public ReadOnly Property CustomPropertyManager(ConfigName As String) As CustomPropertyManager Implements IModelDocExtension.CustomPropertyManager
            Get
                Return _document.PropertiesOf(ConfigName)
            End Get
        End Property

        ''' <summary>Mass properties are not computed here: Status 1 (swMassPropertiesStatus_UnknownError) and Nothing.</summary>
        Public Function GetMassProperties2(Accuracy As Integer, ByRef Status As Integer, UseSystemUnits As Boolean) As Object Implements IModelDocExtension.GetMassProperties2
            Status = 1
            Return Nothing
        End Function

        Public Function GetMaterialPropertyValues(Config_opt As Integer, Config_names As Object) As Object Implements IModelDocExtension.GetMaterialPropertyValues
            Return _document.ActiveConfig.MaterialValues
        End Function

        Public Function SetMaterialPropertyValues(MaterialPropertyValues As Object, Config_opt As Integer, Config_names As Object) As Boolean Implements IModelDocExtension.SetMaterialPropertyValues
            Dim names = If(TryCast(Config_names, Array), New Object() {}).Cast(Of Object).Select(Function(n) CStr(n)).ToList()
            For Each c In _document.Configurations.Where(Function(x) Config_opt = 2 OrElse (Config_opt = 3 AndAlso names.Contains(x.Name)) OrElse (Config_opt <> 2 AndAlso Config_opt <> 3 AndAlso x Is _document.ActiveConfig))
                c.MaterialValues = MaterialPropertyValues
            Next
            _document.MarkDirty()
            Return True
        End Function

        Public Function DeleteSelection2(Options As Integer) As Boolean Implements IModelDocExtension.DeleteSelection2
            Return _document.DeleteSelected()
        End Function

        ''' <summary>Pairs of file name and path of the documents this one references.</summary>
        Public Function GetDependencies(Traverseflag As Boolean, Searchflag As Boolean, AddReadOnlyInfo As Boolean, ViewOnly As Boolean, IncludeBrokenRefs As Boolean) As Object Implements IModelDocExtension.GetDependencies
            Dim paths As IEnumerable(Of String) = New String() {}
            Dim assembly = TryCast(_document, AssemblyDocument)
            If assembly IsNot Nothing Then paths = If(Traverseflag, assembly.AllComponents(), assembly.Components).Select(Function(c) c.PathName)
            Dim drawing = TryCast(_document, DrawingDocument)
            If drawing IsNot Nothing Then paths = drawing.Sheets.SelectMany(Function(s) s.Views).Select(Function(v) v.ModelPath)
            Dim result As New List(Of Object)
            For Each p In paths.Where(Function(x) Not String.IsNullOrEmpty(x)).Distinct(StringComparer.OrdinalIgnoreCase)
                If Not IncludeBrokenRefs AndAlso Not File.Exists(p) Then Continue For
                result.Add(Path.GetFileName(p))
                result.Add(p)
                If AddReadOnlyInfo Then result.Add(File.Exists(p) AndAlso (File.GetAttributes(p) And FileAttributes.ReadOnly) <> 0)
            Next
            If result.Count = 0 Then Return Nothing
            Return result.ToArray()
        End Function

        Public Function GetObjectByPersistReference3(PersistId As Object, ByRef ErrorCode As Integer) As Object Implements IModelDocExtension.GetObjectByPersistReference3
            Dim obj = _document.Selection.FromReference(TryCast(PersistId, Byte()))
            ErrorCode = If(obj Is Nothing, 2, 0)
            Return obj
        End Function

        Public Function GetPackAndGo() As PackAndGo Implements IModelDocExtension.GetPackAndGo
            Return New PackAndGoItem()
        End Function

        Public Function GetPersistReference3(Dispatch As Object) As Object Implements IModelDocExtension.GetPersistReference3
            Return _document.Selection.ToReference(Dispatch)
        End Function

        Public Function GetPLMID() As String Implements IModelDocExtension.GetPLMID
            Return String.Empty
        End Function

        Public Function GetPrintSpecification() As PrintSpecification Implements IModelDocExtension.GetPrintSpecification
            Return New PrintSpecificationItem()
        End Function

        Public Function GetUserPreferenceDouble(UserPreferenceValue As Integer, UserPreferenceOption As Integer) As Double Implements IModelDocExtension.GetUserPreferenceDouble
            Return _document.GetUserPreferenceDoubleValue(UserPreferenceValue)
        End Function

        Public Function SetUserPreferenceDouble(UserPreferenceValue As Integer, UserPreferenceOption As Integer, Value As Double) As Boolean Implements IModelDocExtension.SetUserPreferenceDouble
            Return _document.SetUserPreferenceDoubleValue(UserPreferenceValue, Value)
        End Function

        Public Function GetUserPreferenceInteger(UserPreferenceValue As Integer, UserPreferenceOption As Integer) As Integer Implements IModelDocExtension.GetUserPreferenceInteger
            Return _document.GetUserPreferenceIntegerValue(UserPreferenceValue)
        End Function

        Public Function SetUserPreferenceInteger(UserPreferenceValue As Integer, UserPreferenceOption As Integer, Value As Integer) As Boolean Implements IModelDocExtension.SetUserPreferenceInteger
            Return _document.SetUserPreferenceIntegerValue(UserPreferenceValue, Value)
        End Function

        Public Function GetUserPreferenceString(UserPreferenceValue As Integer, UserPreferenceOption As Integer) As String Implements IModelDocExtension.GetUserPreferenceString
            Return _document.GetUserPreferenceStringValue(UserPreferenceValue)
        End Function

        Public Function SetUserPreferenceString(UserPreferenceValue As Integer, UserPreferenceOption As Integer, Value As String) As Boolean Implements IModelDocExtension.SetUserPreferenceString
            Return _document.SetUserPreferenceStringValue(UserPreferenceValue, Value)
        End Function

        Public Function GetUserPreferenceToggle(UserPreferenceValue As Integer, UserPreferenceOption As Integer) As Boolean Implements IModelDocExtension.GetUserPreferenceToggle
            Return _document.GetUserPreferenceToggle(UserPreferenceValue)
        End Function

        Public Function SetUserPreferenceToggle(UserPreferenceValue As Integer, UserPreferenceOption As Integer, Value As Boolean) As Boolean Implements IModelDocExtension.SetUserPreferenceToggle
            _document.SetUserPreferenceToggle(UserPreferenceValue, Value)
            Return True
        End Function

        Public Sub HideFeatureManager(Hide As Boolean) Implements IModelDocExtension.HideFeatureManager
            _document.FeatureManager.EnableFeatureTree = Not Hide
        End Sub

        Public Function InsertBomTable3(TemplateName As String, X As Double, Y As Double, BomType As Integer, Configuration As String, Hidden As Boolean, IndentedNumberingType As Integer, DetailedCutList As Boolean) As BomTableAnnotation Implements IModelDocExtension.InsertBomTable3
            Dim assembly = TryCast(_document, AssemblyDocument)
            If assembly Is Nothing Then Return Nothing
            Return TableAnnotationItem.Bom(assembly, BomType)
        End Function

        Public Function IsVirtualComponent3(Components As Object, ByRef IsVirtual As Object) As Boolean Implements IModelDocExtension.IsVirtualComponent3
            Dim list = If(TryCast(Components, Array), New Object() {}).Cast(Of Object).ToList()
            IsVirtual = list.Select(Function(c) TypeOf c Is ComponentItem AndAlso DirectCast(c, ComponentItem).IsVirtual).ToArray()
            Return list.Count > 0
        End Function

        Public Sub PrintOut4(PrinterName As String, OutputFile As String, PrintSpecification As Object) Implements IModelDocExtension.PrintOut4
        End Sub

        Public Function RenameDocument(NewName As String) As Integer Implements IModelDocExtension.RenameDocument
            Return 1
        End Function

        Public Function RunCommand(CommandID As Integer, NewTitle As String) As Boolean Implements IModelDocExtension.RunCommand
            _document.App.OpenCommand(CommandID)
            Return False
        End Function

        Public Function SaveAs(Name As String, Version As Integer, Options As Integer, ExportData As Object, ByRef Errors As Integer, ByRef Warnings As Integer) As Boolean Implements IModelDocExtension.SaveAs
            Warnings = 0
            Return _document.SaveTo(Name, Options, Errors)
        End Function

        Public Function SaveAs3(Name As String, Version As Integer, Options As Integer, ExportData As Object, AdvancedSaveAsOptions As Object, ByRef Errors As Integer, ByRef Warnings As Integer) As Boolean Implements IModelDocExtension.SaveAs3
            Return SaveAs(Name, Version, Options, ExportData, Errors, Warnings)
        End Function

        Public Function SavePackAndGo(PackAndGo As PackAndGo) As Object Implements IModelDocExtension.SavePackAndGo
            Return New Integer() {1}
        End Function

        Public Sub SelectAll() Implements IModelDocExtension.SelectAll
            For Each f In _document.Features
                _document.Selection.Add(f, SelectionManagerItem.TypeOf(f), 0, True)
            Next
        End Sub

        ''' <summary>Selects a component ("COMPONENT"), a sheet ("SHEET"), a drawing view ("DRAWINGVIEW") or a feature by its name.</summary>
        Public Function SelectByID2(Name As String, Type As String, X As Double, Y As Double, Z As Double, Append As Boolean, Mark As Integer, Callout As Object, SelectOption As Integer) As Boolean Implements IModelDocExtension.SelectByID2
            Dim found As Object = Nothing
            Dim selectType As Integer
            Dim localName = If(Name, String.Empty).Split("@"c)(0)
            Select Case If(Type, String.Empty).ToUpperInvariant()
                Case "COMPONENT"
                    Dim assembly = TryCast(_document, AssemblyDocument)
                    If assembly IsNot Nothing Then found = assembly.AllComponents().FirstOrDefault(Function(c) String.Equals(c.Name2, localName, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(c.GetSelectByIDString(), Name, StringComparison.OrdinalIgnoreCase))
                    selectType = 20
                Case "SHEET"
                    Dim drawing = TryCast(_document, DrawingDocument)
                    If drawing IsNot Nothing Then found = drawing.Sheet(localName)
                    selectType = 19
                Case "DRAWINGVIEW"
                    Dim drawing = TryCast(_document, DrawingDocument)
                    If drawing IsNot Nothing Then found = drawing.Sheets.SelectMany(Function(s) s.Views).FirstOrDefault(Function(v) String.Equals(v.Name, localName, StringComparison.OrdinalIgnoreCase))
                    selectType = 12
                Case Else
                    Dim feature = FeatureItem.Find(_document.Features, localName)
                    If feature IsNot Nothing Then selectType = SelectionManagerItem.TypeOf(feature)
                    found = feature
            End Select
            If found Is Nothing Then Return False
            Return _document.Selection.Add(found, selectType, Mark, Append)
        End Function

        Public Function UpgradeLegacyCustomProperties(UpgradeAssemblyComponents As Boolean) As Integer Implements IModelDocExtension.UpgradeLegacyCustomProperties
            Return 0
        End Function

        Public Property UsePageSetup As Integer Implements IModelDocExtension.UsePageSetup
    End Class

    Friend Class SelectionManagerItem
        Implements SelectionMgr

        Private Class Entry
            Public Item As Object
            Public Type As Integer
            Public Mark As Integer
        End Class

        Private ReadOnly _document As ModelDocument
        Private ReadOnly _entries As New List(Of Entry)
        Private ReadOnly _references As New List(Of Object)

        Friend Sub New(document As ModelDocument)
            _document = document
        End Sub

        ''' <summary>swSelectType_e of a selectable object.</summary>
        Friend Shared Function [TypeOf](item As Object) As Integer
            Dim feature = TryCast(item, FeatureItem)
            If feature IsNot Nothing Then
                Select Case feature.TypeName
                    Case "CutListFolder" : Return 94
                    Case "SubWeldFolder" : Return 76
                    Case "BomFeat" : Return 97
                End Select
                Return 22
            End If
            If TypeOf item Is ComponentItem Then Return 20
            If TypeOf item Is SheetItem Then Return 19
            If TypeOf item Is ViewItem Then Return 12
            Return 0
        End Function

        Friend ReadOnly Property Count As Integer
            Get
                Return _entries.Count
            End Get
        End Property

        Friend ReadOnly Property Objects As IEnumerable(Of Object)
            Get
                Return _entries.Select(Function(e) e.Item)
            End Get
        End Property

        Friend Function Add(item As Object, type As Integer, mark As Integer, append As Boolean) As Boolean
            If Not append Then _entries.Clear()
            If Not _entries.Any(Function(e) e.Item Is item) Then _entries.Add(New Entry With {.Item = item, .Type = type, .Mark = mark})
            _document.RaiseSelectionChanged(False)
            Return True
        End Function

        Friend Function Remove(item As Object) As Boolean
            Dim removed = _entries.RemoveAll(Function(e) e.Item Is item) > 0
            If removed Then _document.RaiseSelectionChanged(_entries.Count = 0)
            Return removed
        End Function

        Friend Sub Clear()
            If _entries.Count = 0 Then Return
            _entries.Clear()
            _document.RaiseSelectionChanged(True)
        End Sub

        ''' <summary>A persistent reference is the object's index in this document's reference table, as bytes.</summary>
        Friend Function ToReference(item As Object) As Byte()
            If item Is Nothing Then Return Nothing
            Dim index = _references.IndexOf(item)
            If index < 0 Then
                _references.Add(item)
                index = _references.Count - 1
            End If
            Return BitConverter.GetBytes(index)
        End Function

        Friend Function FromReference(reference As Byte()) As Object
            If reference Is Nothing OrElse reference.Length <> 4 Then Return Nothing
            Dim index = BitConverter.ToInt32(reference, 0)
            Return If(index >= 0 AndAlso index < _references.Count, _references(index), Nothing)
        End Function

        ''' <summary>Selected entries with the given mark (-1 for any), 1-based.</summary>
        Private Function At(index As Integer, Optional mark As Integer = -1) As Entry
            Dim list = _entries.Where(Function(e) mark = -1 OrElse e.Mark = mark).ToList()
            Return If(index >= 1 AndAlso index <= list.Count, list(index - 1), Nothing)
        End Function

        Public Function CreateSelectData() As SelectData Implements ISelectionMgr.CreateSelectData
            Return New SelectDataItem()
        End Function

        Public Function GetSelectedObject2(AtIndex As Integer) As Object Implements ISelectionMgr.GetSelectedObject2
            Return GetSelectedObject6(AtIndex, -1)
        End Function

        Public Function GetSelectedObject6(Index As Integer, Mark As Integer) As Object Implements ISelectionMgr.GetSelectedObject6
            Dim entry = At(Index, Mark)
            Return If(entry Is Nothing, Nothing, entry.Item)
        End Function

        Public Function GetSelectedObjectCount() As Integer Implements ISelectionMgr.GetSelectedObjectCount
            Return _entries.Count
        End Function

        Public Function GetSelectedObjectCount2(Mark As Integer) As Integer Implements ISelectionMgr.GetSelectedObjectCount2
            Return _entries.Where(Function(e) Mark = -1 OrElse e.Mark = Mark).Count()
        End Function

        Public Function GetSelectedObjectType(AtIndex As Integer) As Integer Implements ISelectionMgr.GetSelectedObjectType
            Return GetSelectedObjectType3(AtIndex, -1)
        End Function

        Public Function GetSelectedObjectType2(Index As Integer) As Integer Implements ISelectionMgr.GetSelectedObjectType2
            Return GetSelectedObjectType3(Index, -1)
        End Function

        Public Function GetSelectedObjectType3(Index As Integer, Mark As Integer) As Integer Implements ISelectionMgr.GetSelectedObjectType3
            Dim entry = At(Index, Mark)
            Return If(entry Is Nothing, 0, entry.Type)
        End Function

        Public Function GetSelectedObjectsComponent(AtIndex As Integer) As Component2 Implements ISelectionMgr.GetSelectedObjectsComponent
            Return TryCast(GetSelectedObject6(AtIndex, -1), ComponentItem)
        End Function

        Public Function GetSelectedObjectsComponent2(Index As Integer) As Object Implements ISelectionMgr.GetSelectedObjectsComponent2
            Return GetSelectedObjectsComponent3(Index, -1)
        End Function

        Public Function GetSelectedObjectsComponent3(Index As Integer, Mark As Integer) As Object Implements ISelectionMgr.GetSelectedObjectsComponent3
            Return TryCast(GetSelectedObject6(Index, Mark), ComponentItem)
        End Function

        Public Function GetSelectedObjectsDrawingView2(Index As Integer, Mark As Integer) As View Implements ISelectionMgr.GetSelectedObjectsDrawingView2
            Return TryCast(GetSelectedObject6(Index, Mark), ViewItem)
        End Function
    End Class

    Friend Class SelectDataItem
        Implements SelectData

        Public Property Mark As Integer Implements ISelectData.Mark
    End Class

End Namespace

' Stands in for the SolidWorks feature tree and assembly components behind SolidWorks.Interop.sldworks
' Feature, Component2, Entity, BodyFolder and Body2: what the document file holds and what the code sets.
Imports System.IO
Imports System.Xml.Linq

Namespace SolidWorks.Interop.sldworks

    Friend Class FeatureItem
        Implements Feature, Entity

        Private ReadOnly _document As ModelDocument
        Private ReadOnly _parent As FeatureItem
        Friend ReadOnly SubFeatures As New List(Of FeatureItem)
        Friend ReadOnly TypeName As String
        Friend ReadOnly Properties As PropertyStore
        Private ReadOnly _suppressedIn As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly _attributes As New List(Of AttributeItem)
        Private _materialValues As Object

        Friend Sub New(document As ModelDocument, parent As FeatureItem, name As String, typeName As String)
            _document = document
            _parent = parent
            Me.Name = name
            Me.TypeName = typeName
            Properties = New PropertyStore(document)
        End Sub

        Friend Shared Function FromXml(document As ModelDocument, parent As FeatureItem, e As XElement) As FeatureItem
            Dim feature As New FeatureItem(document, parent, CStr(e.Attribute("name")), CStr(e.Attribute("type")))
            feature.ExcludeFromCutList = CStr(e.Attribute("excludeFromCutList")) = "true"
            For Each c In If(CStr(e.Attribute("suppressedIn")), String.Empty).Split(New Char() {"|"c}, StringSplitOptions.RemoveEmptyEntries)
                feature._suppressedIn.Add(c)
            Next
            feature.Properties.ReadXml(e)
            For Each s In e.Elements("Feature")
                feature.SubFeatures.Add(FromXml(document, feature, s))
            Next
            Return feature
        End Function

        Friend Function ToXml() As XElement
            Dim e As New XElement("Feature", New XAttribute("name", Name), New XAttribute("type", TypeName),
                                  New XAttribute("excludeFromCutList", If(ExcludeFromCutList, "true", "false")),
                                  New XAttribute("suppressedIn", String.Join("|", _suppressedIn)))
            Properties.WriteXml(e)
            For Each s In SubFeatures
                e.Add(s.ToXml())
            Next
            Return e
        End Function

        Friend Shared Function All(features As IEnumerable(Of FeatureItem)) As IEnumerable(Of FeatureItem)
            Return features.SelectMany(Function(f) New FeatureItem() {f}.Concat(All(f.SubFeatures)))
        End Function

        Friend Shared Function Find(features As IEnumerable(Of FeatureItem), name As String) As FeatureItem
            Return All(features).FirstOrDefault(Function(f) String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Private ReadOnly Property Siblings As List(Of FeatureItem)
            Get
                Return If(_parent Is Nothing, _document.Features, _parent.SubFeatures)
            End Get
        End Property

        Friend Function Remove() As Boolean
            Return Siblings.Remove(Me)
        End Function

        Friend Sub SetSuppressed(configuration As String, suppressed As Boolean)
            If suppressed Then _suppressedIn.Add(configuration) Else _suppressedIn.Remove(configuration)
            _document.MarkDirty()
        End Sub

        Friend Sub AddAttribute(attribute As AttributeItem)
            _attributes.Add(attribute)
        End Sub

        Public ReadOnly Property CustomPropertyManager As CustomPropertyManager Implements IFeature.CustomPropertyManager
            Get
                Return Properties
            End Get
        End Property

        Public Property ExcludeFromCutList As Boolean Implements IFeature.ExcludeFromCutList

        Public Function GetFirstSubFeature() As Object Implements IFeature.GetFirstSubFeature
            Return SubFeatures.FirstOrDefault()
        End Function

        Public Function GetMaterialPropertyValues() As Object Implements IFeature.GetMaterialPropertyValues
            Return _materialValues
        End Function

        Public Sub SetMaterialPropertyValues(MaterialPropertyValues As Object) Implements IFeature.SetMaterialPropertyValues
            _materialValues = MaterialPropertyValues
        End Sub

        Private Function NextOf() As FeatureItem
            Dim list = Siblings
            Dim index = list.IndexOf(Me)
            Return If(index >= 0 AndAlso index + 1 < list.Count, list(index + 1), Nothing)
        End Function

        Public Function GetNextFeature() As Object Implements IFeature.GetNextFeature
            Return If(_parent Is Nothing, NextOf(), Nothing)
        End Function

        Public Function GetNextSubFeature() As Object Implements IFeature.GetNextSubFeature
            Return If(_parent Is Nothing, Nothing, NextOf())
        End Function

        Public Function GetOwnerFeature() As Feature Implements IFeature.GetOwnerFeature
            Return _parent
        End Function

        Public Function GetSpecificFeature2() As Object Implements IFeature.GetSpecificFeature2
            Select Case TypeName
                Case "CutListFolder", "SubWeldFolder", "SolidBodyFolder", "SurfaceBodyFolder"
                    Return New BodyFolderItem(Me)
                Case "BomFeat"
                    Return New BomFeatureItem(Me)
            End Select
            Return Me
        End Function

        Public Function GetTypeName() As String Implements IFeature.GetTypeName
            Return TypeName
        End Function

        Public Function GetTypeName2() As String Implements IFeature.GetTypeName2
            Return TypeName
        End Function

        Public Function IsSuppressed() As Boolean Implements IFeature.IsSuppressed
            Return _suppressedIn.Contains(_document.ActiveConfig.Name)
        End Function

        Public Function IsSuppressed2(Config_opt As Integer, Config_names As Object) As Object Implements IFeature.IsSuppressed2
            Return ConfigurationNames(Config_opt, Config_names).Select(Function(c) _suppressedIn.Contains(c)).ToArray()
        End Function

        ''' <summary>Configurations named by swInConfigurationOpts_e: 1 this one, 2 all, 3 those given.</summary>
        Private Function ConfigurationNames(configOption As Integer, names As Object) As IEnumerable(Of String)
            Select Case configOption
                Case 2 : Return _document.Configurations.Select(Function(c) c.Name)
                Case 3 : Return If(TryCast(names, Array), New String() {}).Cast(Of Object).Select(Function(n) CStr(n))
                Case Else : Return New String() {_document.ActiveConfig.Name}
            End Select
        End Function

        Public Property Name As String Implements IFeature.Name

        Public Function Select2(Append As Boolean, Mark As Integer) As Boolean Implements IFeature.Select2
            Return _document.Selection.Add(Me, SelectionManagerItem.TypeOf(Me), Mark, Append)
        End Function

        Public Function SetSuppression2(SuppressionState As Integer, Config_opt As Integer, Config_names As Object) As Boolean Implements IFeature.SetSuppression2
            For Each c In ConfigurationNames(Config_opt, Config_names).ToList()
                SetSuppressed(c, SuppressionState = 0)
            Next
            Return True
        End Function

        Public Function GetEntityType() As Integer Implements IEntity.GetType
            Return SelectionManagerItem.TypeOf(Me)
        End Function

        Public Function Select4(Append As Boolean, Data As SelectData) As Boolean Implements IEntity.Select4
            Return Select2(Append, 0)
        End Function

        Public Function DeSelect() As Boolean Implements IFeature.DeSelect, IEntity.DeSelect
            Return _document.Selection.Remove(Me)
        End Function

        Public Function FindAttribute(AttributeDef As Object, WhichOne As Integer) As Object Implements IEntity.FindAttribute
            Dim matches = _attributes.Where(Function(a) a.Definition Is AttributeDef).ToList()
            Return If(WhichOne >= 0 AndAlso WhichOne < matches.Count, matches(WhichOne), Nothing)
        End Function
    End Class

    Friend Class BodyFolderItem
        Implements BodyFolder

        Private ReadOnly _feature As FeatureItem

        Friend Sub New(feature As FeatureItem)
            _feature = feature
        End Sub

        Public Function GetBodies() As Object Implements IBodyFolder.GetBodies
            Dim bodies = _feature.SubFeatures.Select(Function(f) CObj(New BodyItem(f.Name))).ToArray()
            Return If(bodies.Length = 0, Nothing, bodies)
        End Function

        Public Function GetBodyCount() As Integer Implements IBodyFolder.GetBodyCount
            Return _feature.SubFeatures.Count
        End Function

        ''' <summary>swCutListType_e of the folder's feature type.</summary>
        Public Function GetCutListType() As Integer Implements IBodyFolder.GetCutListType
            Select Case _feature.Properties.GetValue("CutListType")
                Case "Weldment" : Return 1
                Case "SheetMetal" : Return 2
            End Select
            Return 0
        End Function
    End Class

    Friend Class BodyItem
        Implements Body2

        Friend Sub New(name As String)
            Me.Name = name
        End Sub

        Public Function GetMaterialPropertyName(ConfigName As String, ByRef Database As String) As String Implements IBody2.GetMaterialPropertyName
            Database = String.Empty
            Return String.Empty
        End Function

        Public Property Name As String Implements IBody2.Name

        Public Function Select2(Append As Boolean, Data As SelectData) As Boolean Implements IBody2.Select2
            Return False
        End Function
    End Class

    Friend Class ComponentItem
        Implements Component2, Entity, Component

        Private ReadOnly _assembly As AssemblyDocument
        Private ReadOnly _parent As ComponentItem
        Private _rootConfiguration As String
        Private _materialValues As Object

        Friend Sub New(assembly As AssemblyDocument, parent As ComponentItem)
            _assembly = assembly
            _parent = parent
        End Sub

        Friend PathName As String = String.Empty
        Friend Suppression As Integer = 3

        ''' <summary>The root component of an assembly configuration: its children are the top-level components.</summary>
        Friend Shared Function Root(assembly As AssemblyDocument, configuration As String) As ComponentItem
            Return New ComponentItem(assembly, Nothing) With {.PathName = assembly.GetPathName(), .ReferencedConfiguration = configuration, ._rootConfiguration = configuration, .Name2 = String.Empty}
        End Function

        Friend Shared Function FromXml(assembly As AssemblyDocument, parent As ComponentItem, e As XElement) As ComponentItem
            Return New ComponentItem(assembly, parent) With {
                .PathName = CStr(e.Attribute("path")), .ReferencedConfiguration = CStr(e.Attribute("configuration")),
                .Name2 = CStr(e.Attribute("name")), .Suppression = If(CType(e.Attribute("suppression"), Integer?), 3),
                .Visible = If(CType(e.Attribute("visible"), Integer?), 1), .ExcludeFromBOM = CStr(e.Attribute("excludeFromBom")) = "true",
                .Solving = If(CType(e.Attribute("solving"), Integer?), 0), .ComponentReference = If(CStr(e.Attribute("reference")), String.Empty)}
        End Function

        Friend Function ToXml() As XElement
            Return New XElement("Component", New XAttribute("path", PathName), New XAttribute("configuration", If(ReferencedConfiguration, String.Empty)),
                                New XAttribute("name", If(Name2, String.Empty)), New XAttribute("suppression", Suppression), New XAttribute("visible", Visible),
                                New XAttribute("excludeFromBom", If(ExcludeFromBOM, "true", "false")), New XAttribute("solving", Solving),
                                New XAttribute("reference", If(ComponentReference, String.Empty)))
        End Function

        Private ReadOnly Property IsRoot As Boolean
            Get
                Return _rootConfiguration IsNot Nothing
            End Get
        End Property

        Friend Function Remove() As Boolean
            Return _parent Is Nothing AndAlso _assembly.Components.Remove(Me)
        End Function

        ''' <summary>The components of a sub-assembly, read from its file.</summary>
        Private Function Children() As List(Of ComponentItem)
            If IsRoot Then Return _assembly.Components
            If ModelDocument.TypeFromPath(PathName) <> 2 OrElse Suppression = 0 Then Return New List(Of ComponentItem)
            Dim model = TryCast(_assembly.App.Load(PathName, 2, False, Nothing, False), AssemblyDocument)
            If model Is Nothing Then Return New List(Of ComponentItem)
            Return model.Components.Select(Function(c) New ComponentItem(_assembly, Me) With {
                .PathName = c.PathName, .ReferencedConfiguration = c.ReferencedConfiguration, .Name2 = Name2 & "/" & c.Name2,
                .Suppression = c.Suppression, .Visible = c.Visible, .ExcludeFromBOM = c.ExcludeFromBOM, .Solving = c.Solving,
                .ComponentReference = c.ComponentReference}).ToList()
        End Function

        Friend Function SelfAndDescendants() As IEnumerable(Of ComponentItem)
            Return New ComponentItem() {Me}.Concat(Children().SelectMany(Function(c) c.SelfAndDescendants()))
        End Function

        Public Property ComponentReference As String = String.Empty Implements IComponent2.ComponentReference
        Public Property ExcludeFromBOM As Boolean Implements IComponent2.ExcludeFromBOM

        Public Function GetChildren() As Object Implements IComponent2.GetChildren
            Return Children().Cast(Of Object).ToArray()
        End Function

        Public Function GetMaterialPropertyValues2(Config_opt As Integer, Config_names As Object) As Object Implements IComponent2.GetMaterialPropertyValues2
            Return _materialValues
        End Function

        Public Function SetMaterialPropertyValues2(MaterialPropertyValues As Object, Config_opt As Integer, Config_names As Object) As Boolean Implements IComponent2.SetMaterialPropertyValues2
            _materialValues = MaterialPropertyValues
            _assembly.MarkDirty()
            Return True
        End Function

        Public Function GetModelDoc() As Object Implements IComponent2.GetModelDoc
            Return GetModelDoc2()
        End Function

        ''' <summary>The component's document, loaded hidden from its file; Nothing while suppressed or missing.</summary>
        Public Function GetModelDoc2() As Object Implements IComponent2.GetModelDoc2
            If IsRoot Then Return _assembly
            If Suppression = 0 Then Return Nothing
            Return _assembly.App.Load(PathName, 0, False, Nothing, False)
        End Function

        Public Function GetParent() As Component2 Implements IComponent2.GetParent
            Return _parent
        End Function

        Public Function GetPathName() As String Implements IComponent2.GetPathName
            Return PathName
        End Function

        Public Function GetSelectByIDString() As String Implements IComponent2.GetSelectByIDString
            Return Name2 & "@" & Path.GetFileNameWithoutExtension(_assembly.GetPathName())
        End Function

        Public Function GetSuppression() As Integer Implements IComponent2.GetSuppression
            Return Suppression
        End Function

        Public Function GetSuppression2() As Integer Implements IComponent2.GetSuppression2
            Return Suppression
        End Function

        ''' <summary>Returns swSuppressionError_e: 2 when changed, 0 for a component that cannot change.</summary>
        Public Function SetSuppression2(State As Integer) As Integer Implements IComponent2.SetSuppression2
            If IsRoot Then Return 0
            Suppression = State
            _assembly.MarkDirty()
            Return 2
        End Function

        Public Function IsEnvelope() As Boolean Implements IComponent2.IsEnvelope
            Return False
        End Function

        Public Function IsSuppressed() As Boolean Implements IComponent2.IsSuppressed
            Return Suppression = 0
        End Function

        Public ReadOnly Property IsVirtual As Boolean Implements IComponent2.IsVirtual
            Get
                Return If(Name2, String.Empty).Contains("^")
            End Get
        End Property

        Public Property Name2 As String Implements IComponent2.Name2
        Public Property ReferencedConfiguration As String Implements IComponent2.ReferencedConfiguration

        Public Sub SetVisibility(Visibility As Integer, Config_opt As Integer, Config_names As Object) Implements IComponent2.SetVisibility
            Visible = Visibility
            _assembly.MarkDirty()
        End Sub

        Public Property Solving As Integer Implements IComponent2.Solving
        Public Property Visible As Integer = 1 Implements IComponent2.Visible

        Public Function FindAttribute(AttributeDef As Object, WhichOne As Integer) As Object Implements IEntity.FindAttribute
            Return Nothing
        End Function

        Public Function GetEntityType() As Integer Implements IEntity.GetType
            Return 20
        End Function

        Public Function Select4(Append As Boolean, Data As SelectData) As Boolean Implements IEntity.Select4
            Return _assembly.Selection.Add(Me, 20, 0, Append)
        End Function

        Public Function [Select](AppendFlag As Boolean) As Boolean Implements IComponent.Select
            Return Select4(AppendFlag, Nothing)
        End Function

        Public Function DeSelect() As Boolean Implements IEntity.DeSelect, IComponent.DeSelect
            Return _assembly.Selection.Remove(Me)
        End Function
    End Class

End Namespace

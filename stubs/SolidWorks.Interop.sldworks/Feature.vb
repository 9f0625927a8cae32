' Stands in for SolidWorks.Interop.sldworks (SolidWorks API): Feature, Component2, Entity, Attribute,
' AttributeDef, Parameter, Body2, BodyFolder, Dimension, DisplayDimension, Annotation and Mate2.
Namespace SolidWorks.Interop.sldworks

    Public Interface IFeature
        ReadOnly Property CustomPropertyManager As CustomPropertyManager
        Property ExcludeFromCutList As Boolean
        Function GetFirstSubFeature() As Object
        Function GetMaterialPropertyValues() As Object
        Sub SetMaterialPropertyValues(MaterialPropertyValues As Object)
        Function GetNextFeature() As Object
        Function GetNextSubFeature() As Object
        Function GetOwnerFeature() As Feature
        Function GetSpecificFeature2() As Object
        Function GetTypeName() As String
        Function GetTypeName2() As String
        Sub ListExternalFileReferences2(ByRef ModelPathName As Object, ByRef ComponentPathName As Object, ByRef Feature As Object, ByRef DataType As Object, ByRef Status As Object, ByRef RefEntity As Object, ByRef FeatComp As Object, ByRef ConfigOption As Integer, ByRef ConfigName As String)
        Function IsSuppressed() As Boolean
        Function IsSuppressed2(Config_opt As Integer, Config_names As Object) As Object
        Property Name As String
        Function Select2(Append As Boolean, Mark As Integer) As Boolean
        Function DeSelect() As Boolean
        Function SetSuppression2(SuppressionState As Integer, Config_opt As Integer, Config_names As Object) As Boolean
    End Interface

    Public Interface Feature : Inherits IFeature
    End Interface

    Public Interface IComponent2
        Property ComponentReference As String
        Property ExcludeFromBOM As Boolean
        Function GetChildren() As Object
        Function GetMaterialPropertyValues2(Config_opt As Integer, Config_names As Object) As Object
        Function SetMaterialPropertyValues2(MaterialPropertyValues As Object, Config_opt As Integer, Config_names As Object) As Boolean
        Function GetModelDoc() As Object
        Function GetModelDoc2() As Object
        Function GetParent() As Component2
        Function GetPathName() As String
        Function GetSelectByIDString() As String
        Function GetSuppression() As Integer
        Function GetSuppression2() As Integer
        Function SetSuppression2(State As Integer) As Integer
        Function IsEnvelope() As Boolean
        Function IsSuppressed() As Boolean
        ReadOnly Property IsVirtual As Boolean
        Property Name2 As String
        Property ReferencedConfiguration As String
        Sub SetVisibility(Visibility As Integer, Config_opt As Integer, Config_names As Object)
        Property Solving As Integer
        Property Visible As Integer
    End Interface

    Public Interface Component2 : Inherits IComponent2
    End Interface

    Public Interface IEntity
        Function FindAttribute(AttributeDef As Object, WhichOne As Integer) As Object
        Function Select4(Append As Boolean, Data As SelectData) As Boolean
        Shadows Function [GetType]() As Integer
        Function DeSelect() As Boolean
    End Interface

    Public Interface Entity : Inherits IEntity
    End Interface

    Public Interface IAttribute
        Function GetParameter(NameIn As String) As Object
    End Interface

    Public Interface Attribute : Inherits IAttribute
    End Interface

    Public Interface IAttributeDef
        Function AddParameter(NameIn As String, Type As Integer, DefaultValue As Double, Options As Integer) As Boolean
        Function CreateInstance5(OwnerDoc As Object, OwnerObj As Object, NameIn As String, Options As Integer, ConfigurationOption As Integer) As Attribute
        Function Register() As Boolean
    End Interface

    Public Interface AttributeDef : Inherits IAttributeDef
    End Interface

    Public Interface IParameter
        Function GetStringValue() As String
        Function SetStringValue2(StringValue As String, Config_opt As Integer, Config_name As String) As Boolean
    End Interface

    Public Interface Parameter : Inherits IParameter
    End Interface

    Public Interface IBody2
        Function GetMaterialPropertyName(ConfigName As String, ByRef Database As String) As String
        Property Name As String
        Function Select2(Append As Boolean, Data As SelectData) As Boolean
    End Interface

    Public Interface Body2 : Inherits IBody2
    End Interface

    Public Interface IBodyFolder
        Function GetBodies() As Object
        Function GetBodyCount() As Integer
        Function GetCutListType() As Integer
    End Interface

    Public Interface BodyFolder : Inherits IBodyFolder
    End Interface

    Public Interface IDimension
        ReadOnly Property FullName As String
        Function [GetType]() As Integer
        Function GetUserValueIn(Doc As Object) As Double
        Property SystemValue As Double
        Property Value As Double
    End Interface

    Public Interface Dimension : Inherits IDimension
    End Interface

    Public Interface IDisplayDimension
        Function GetDimension() As Object
        Function GetAnnotation() As Object
    End Interface

    Public Interface DisplayDimension : Inherits IDisplayDimension
    End Interface

    Public Interface IAnnotation
        Function GetNext3() As Object
        Function Select3(AllowMultiSelect As Boolean, Data As SelectData) As Boolean
        Function DeSelect() As Boolean
        Function GetSpecificAnnotation() As Object
        Function [GetType]() As Integer
        Function IsDangling() As Boolean
        Property Layer As String
        Property Visible As Integer
    End Interface

    Public Interface Annotation : Inherits IAnnotation
    End Interface

    Public Interface IComponent
        Function [Select](AppendFlag As Boolean) As Boolean
        Function DeSelect() As Boolean
    End Interface

    Public Interface Component : Inherits IComponent
    End Interface

    Public Interface IMate2
    End Interface

    Public Interface Mate2 : Inherits IMate2
    End Interface

End Namespace

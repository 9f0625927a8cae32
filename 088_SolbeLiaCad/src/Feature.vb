' Models one node of a document's feature tree: each feature knows its document, its optional
' parent and its named children. It resolves parameters through "@"-separated paths that walk down
' the children before asking the document for the parameter itself. Equals and the cached hash
' both identify a feature by its type, its name and its parent chain. The parameter infos and the
' path string are built on first use and kept. Dispose releases any loaded parameter infos and the
' child dictionary. Overridable members supply the type, name, native identifier and parameter
' creation.
Imports System.Text
Imports SolbeLia.Interfaces.Cad

Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports SolbeLia.Library

Public MustInherit Class Feature
    Implements IFeature

    ''' <summary>
    ''' Computed from type, name and parent on the first GetHashCode call, then reused without
    ''' recomputation.
    ''' </summary>
    Private _hash As Integer?

    ''' <summary>
    ''' Feature's immediate children
    ''' </summary>
    Protected Friend ReadOnly ChildFeatures As New FeatureDictionary
    ''' <summary>
    ''' Read-only view over ChildFeatures, handed out through IFeature.ChildFeatures, so outside
    ''' code can read the children while only derived and same-assembly code can change them.
    ''' </summary>
    Private _childFeatures As New ReadOnlyDictionary(Of String, IFeature)(ChildFeatures)
    ''' <summary>
    ''' Filled on the first read of Parameters and kept; it stays Nothing until then, which lets
    ''' Dispose skip parameters that were never loaded.
    ''' </summary>
    Private _parameters As IDictionary(Of String, IParameterInfo)
    Private _document As IDocument
    Private _parentFeature As IFeature
    ''' <summary>
    ''' Cached result of Path; Nothing means the path has not been built yet.
    ''' </summary>
    Private _path As String

    ''' <summary>
    ''' Takes the document from the parent, so parentFeature must not be Nothing; the chained
    ''' constructor runs first, then the parent is recorded.
    ''' </summary>
    Protected Sub New(parentFeature As IFeature)
        Me.New(parentFeature.Document)

        _parentFeature = parentFeature
    End Sub

    ''' <summary>
    ''' Creates a top-level feature with no parent, so its Path is just its own name and Rename goes
    ''' through the document.
    ''' </summary>
    Protected Sub New(parentDocument As IDocument)
        _document = parentDocument
    End Sub

    ''' <summary>
    ''' Stored on the document, not per feature, so setting it through any feature changes it for
    ''' every feature of that document.
    ''' </summary>
    Public Overridable Property ConfigurationSpecificity As ConfigurationSpecificity Implements IParameterSource.ConfigurationSpecificity
        Get
            Return Document.ConfigurationSpecificity
        End Get
        Set(value As ConfigurationSpecificity)
            Document.ConfigurationSpecificity = value
        End Set
    End Property
    ''' <summary>
    ''' Resolves the path to a parameter info, then asks the document for the
    ''' configuration-independent parameter (configuration Nothing); an empty or unresolvable path
    ''' gives Nothing.
    ''' </summary>
    Default Public ReadOnly Property Parameter(parameterPath As String) As IParameter Implements IParameterSource.Parameter
        Get
            Dim retVal As IParameter = Nothing
            Dim pi As IParameterInfo = ParameterInfo(parameterPath)
            If pi Is Nothing Then Return retVal
            retVal = Document.Parameters(pi, Nothing)

            Return retVal
        End Get
    End Property

    ''' <summary>
    ''' Tries the parameter specific to the named configuration first, and falls back to the
    ''' configuration-independent one when the document returns Nothing. An empty or Nothing
    ''' configuration name takes the single-argument route instead.
    ''' </summary>
    Default Public ReadOnly Property Parameter(parameterPath As String, configurationName As String) As IParameter Implements IParameterSource.Parameter
        Get
            If String.IsNullOrEmpty(configurationName) Then Return Me.Parameter(parameterPath)

            Dim retVal As IParameter = Nothing
            Dim pi As IParameterInfo = ParameterInfo(parameterPath)
            Dim configuration As IConfiguration = Nothing

            configuration = Document.Configurations(configurationName)

            retVal = Document.Parameters(pi, configuration)
            If retVal Is Nothing Then
                retVal = Document.Parameters(pi, Nothing)
            End If

            Return retVal
        End Get
    End Property
    ''' <summary>
    ''' Walks a path of the form "param@child@grandchild". The Stack is filled in array order, so
    ''' the last part is popped first and looked up among this feature's children. Each later part
    ''' is looked up among the previous result's children until one part is left as the parameter
    ''' name. Example: "D1@Sketch1@Boss" pops Boss as a child of Me, then Sketch1 as a child of
    ''' Boss, and returns Sketch1's Parameters("D1"). A path without "@" is looked up directly on
    ''' this feature.
    ''' </summary>
    Friend ReadOnly Property ParameterInfo(parameterPath As String) As IParameterInfo Implements IParameterSource.ParameterInfo
        Get
            Dim retVal As IParameterInfo

            If String.IsNullOrEmpty(parameterPath) Then Return Nothing

            Dim pathParts As New Stack(Of String)(parameterPath.Split("@"c))
            Dim source As IFeature = Me

            Do While (source IsNot Nothing AndAlso pathParts.Count <> 1)
                Dim partialName = pathParts.Pop
                source = source.ChildFeatures(partialName)
            Loop
            ' If a child lookup gave Nothing, the walk stopped early and no parameter info is
            ' returned.
            If source Is Nothing Then Return Nothing
            Dim parameterName = pathParts.Pop

            retVal = source.Parameters(parameterName)

            Return retVal
        End Get


    End Property

#Region "Equals()"


    ''' <summary>
    ''' Equal when the other object is an IFeature with the same Type and Name and either both have
    ''' no parent or the parents are equal. The parent comparison calls Equals again, so whole
    ''' ancestor chains are compared.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        ' If obj is Nothing, we are not equal
        If obj Is Nothing Then Return False

        If GetType(IFeature).IsAssignableFrom(obj.GetType) Then
            If CType(obj, IFeature).Type.Equals(Me.Type) AndAlso String.Equals(Name, CType(obj, IFeature).Name) Then
                If _parentFeature Is Nothing Then
                    If CType(obj, IFeature).ParentFeature Is Nothing Then
                        Return True
                    End If
                ElseIf _parentFeature.Equals(CType(obj, IFeature).ParentFeature) Then
                    Return True
                End If
            End If
        End If

        Return False
    End Function

#End Region

#Region "GetHashCode"


    ''' <summary>
    ''' Built from the same three values Equals compares, through an anonymous type with Key fields
    ''' whose hash combines them. The parent's own hash is part of it, so the call goes up the tree
    ''' once; the result is then cached.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        If Not _hash.HasValue Then
            Me._hash = New With {Key .Type = Type, Key .Name = Name, Key .Patent = ParentFeature}.GetHashCode
        End If
        Return _hash.Value
    End Function

#End Region

    Public Overridable Function Activate() As Boolean Implements IFeature.Activate
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' Implements IFeature.ChildFeatures by returning the read-only view rather than the mutable
    ''' dictionary.
    ''' </summary>
    Private ReadOnly Property ChildFeatures1 As IDictionary(Of String, IFeature) Implements IFeature.ChildFeatures
        Get
            Return _childFeatures
        End Get
    End Property

    ''' <summary>
    ''' Folder features are named by their FeatureType value's enum name, whatever GetName would
    ''' return; all other features use GetName.
    ''' </summary>
    Public ReadOnly Property Name As String Implements IFeature.Name
        Get
            Select Case Me.Type
                Case FeatureType.SOLID_BODIES_FOLDER, FeatureType.SHEET_METAL_FOLDER, FeatureType.SURFACE_BODIES_FOLDER, FeatureType.MATES_FOLDER, FeatureType.J3D_FEATURES_FOLDER, FeatureType.ASSEMBLY_FOLDER, FeatureType.CUT_LIST_FOLDER
                    Return Type.ToString
            End Select
            Return GetName()
        End Get
    End Property

    ''' <summary>
    ''' Overridable; by default the name is the runtime class name.
    ''' </summary>
    Protected Overridable Function GetName() As String
        Return Me.GetType().Name
    End Function
    Public Overridable ReadOnly Property NativeIdentifier As Object Implements IFeature.NativeIdentifier
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Built through GetParameters on first access and reused afterwards, so GetParameters runs
    ''' only once per feature through this property.
    ''' </summary>
    Public ReadOnly Property Parameters As IDictionary(Of String, IParameterInfo) Implements IFeature.Parameters
        Get
            If _parameters Is Nothing Then _parameters = Me.GetParameters
            Return _parameters
        End Get
    End Property

    ''' <summary>
    ''' Wraps a ParameterInfoDictionary for this feature in a read-only view.
    ''' </summary>
    Public Overridable Function GetParameters() As IDictionary(Of String, IParameterInfo) Implements IFeature.GetParameters
        Return New ReadOnlyDictionary(Of String, IParameterInfo)(New ParameterInfoDictionary(Me))
    End Function

    Public ReadOnly Property Document As IDocument Implements IFeature.Document
        Get
            Return _document
        End Get
    End Property

    Public ReadOnly Property ParentFeature As IFeature Implements IFeature.ParentFeature
        Get
            Return _parentFeature
        End Get
    End Property

    ''' <summary>
    ''' Built once from the feature's own name followed by each ancestor's name, each prefixed with
    ''' "@", walking up ParentFeature. Fillet1 under Body1 under the root Part gives
    ''' "Fillet1@Body1@Part". The string is cached after the first call.
    ''' </summary>
    Public ReadOnly Property Path As String Implements IFeature.Path
        Get
            If _path Is Nothing Then
                Dim sb As New StringBuilder()
                Dim current = Me.ParentFeature
                Do While (current IsNot Nothing)
                    sb.Append("@")
                    sb.Append(current.Name)
                    current = current.ParentFeature
                Loop
                sb.Insert(0, Name)
                _path = sb.ToString
            End If

            Return _path
        End Get
    End Property

    ''' <summary>
    ''' Nothing here yields the enum's default value. It is overridable, and Name, Equals and
    ''' GetHashCode all depend on it.
    ''' </summary>
    Public Overridable ReadOnly Property Type As FeatureType Implements IFeature.Type
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The base feature creates no parameters, and with AllowsNewParameters False it reports that
    ''' it accepts no new ones.
    ''' </summary>
    Public Overridable Function CreateParameter(parameterInfo As IParameterInfo, ByVal configuration As IConfiguration) As IParameter Implements IFeature.CreateParameter
        Return Nothing
    End Function

    Public Overridable ReadOnly Property AllowsNewParameters As Boolean Implements IFeature.AllowsNewParameters
        Get
            Return False
        End Get
    End Property

    Public Overridable Function CreateParameterInfo(name As String) As IParameterInfo Implements IFeature.CreateParameterInfo
        Throw New NotImplementedException("Feature.CreateParameterInfo")
    End Function



    Private _isDisposed As Boolean = False

    Public ReadOnly Property IsDisposed As Boolean Implements IFeature.IsDisposed
        ' Implementing IDisposable
        Get
            Return _isDisposed
        End Get
    End Property


    ''' <summary>
    ''' Parameter infos are disposed only if Parameters was ever read, then the child dictionary is
    ''' disposed. The flag is set even when disposing is False, and a second call does no cleanup.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me._isDisposed Then
            If disposing Then
                ' free other state (managed objects).
                If _parameters IsNot Nothing Then
                    For Each param In _parameters.Values
                        param.Dispose()
                    Next
                End If
                ChildFeatures.Dispose()
            End If
        End If
        Me._isDisposed = True
    End Sub

    ''' <summary>
    ''' Runs the managed cleanup, then suppresses finalization.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    Protected Overridable Sub OnPropertyChanged(e As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, e)
    End Sub

    Public Overrides Function ToString() As String
        Return Name
    End Function

    ''' <summary>
    ''' A feature without a parent is renamed by the concrete Document class; the cast fails for any
    ''' other IDocument. A child is re-keyed in its parent's ChildFeatures under newName only if its
    ''' current Name is a key there; otherwise nothing changes. The parent must be a Feature for the
    ''' cast to succeed.
    ''' </summary>
    Public Overridable Sub Rename(newName As String)
        If ParentFeature Is Nothing Then
            CType(Document, Document).RenameFeature(Me, newName)
            Return
        End If


        With CType(ParentFeature, Feature)
            If .ChildFeatures.ContainsKey(Name) Then
                .ChildFeatures.Remove(Name)
                .ChildFeatures.Add(newName, Me)
            End If
        End With

    End Sub

    ''' <summary>
    ''' By default the feature takes no part in a cut list and is not excluded from one; both
    ''' members are overridable.
    ''' </summary>
    Public Overridable ReadOnly Property CutListItemType As CutListItemType Implements IFeature.CutListItemType
        Get
            Return Interfaces.Cad.CutListItemType.NoCutList
        End Get
    End Property

    Public Overridable ReadOnly Property ExcludeFromCutList As Boolean Implements IFeature.ExcludeFromCutList
        Get
            Return False
        End Get
    End Property
End Class

' Holds one feature of a document's feature tree: its name, type, suppression flag, a native
' identifier, child features and parameter definitions. It implements IFeatureInfo by exposing the
' same backing fields, and compares equal to any IFeatureInfo with the same type, name and parent
' chain. Parameters are reached by an '@'-separated path that walks down the child features and
' creates any missing user parameter definition. The actual values are then fetched from the
' owning Document per configuration. The two collection-change handlers keep each child's Document
' and parent links in step with membership, and bubble parameter deletions up the tree through
' ParameterDeleted.
Imports SolbeLia.Interfaces
Imports System.Collections.Specialized

Partial Public Class FeatureDefinition
    Implements IFeatureInfo
    Implements IParameterSource

#Region "Constructors"
    ''' <summary>
    ''' Chains to the document constructor first, so both collections exist before the parent link
    ''' is set.
    ''' </summary>
    Friend Sub New(ByVal parentFeature As FeatureDefinition)
        Me.New(parentFeature.Document)
        _parentFeature = parentFeature
    End Sub

    Friend Sub New(ByVal parentDocument As Document)
        _document = parentDocument
        ' Both collections are given this feature as owner.
        _parameters = New ParameterDefinitionCollection(Me)
        _childFeatures = New FeatureDefinitionCollection(Me)
    End Sub

    ''' <summary>
    ''' Copies the descriptive fields from another IFeatureInfo. Parent and collection contents are
    ''' not copied.
    ''' </summary>
    Friend Sub New(ByVal info As IFeatureInfo, ByVal parentDocument As Document)
        Me.New(parentDocument)
        _name = info.Name
        _type = info.Type
        _nativeIdentifier = info.NativeIdentifier
        _isSuppressed = info.IsSuppressed
    End Sub

    Friend Sub New(ByVal info As IFeatureInfo, ByVal parentFeature As FeatureDefinition)
        Me.New(info, parentFeature.Document)
        _parentFeature = parentFeature
    End Sub
#End Region

#Region "Properties"
    Private WithEvents _childFeatures As FeatureDefinitionCollection

    Public ReadOnly Property ChildFeatures As FeatureDefinitionCollection
        Get
            ' Fill runs on every read, so callers always get the collection after it has been
            ' filled. After Invalidate, the next read calls Fill again.
            _childFeatures.Fill()
            Return _childFeatures
        End Get
    End Property


    Private _name As String
    Public Property Name As String
        Get
            Return _name
        End Get
        Friend Set(ByVal value As String)
            _name = value
        End Set
    End Property

    Private _parentFeature As FeatureDefinition
    Public Property ParentFeature As FeatureDefinition
        Get
            Return _parentFeature
        End Get
        Friend Set(ByVal value As FeatureDefinition)
            _parentFeature = value
        End Set
    End Property

    Private _document As Document
    Public Property Document As Document
        Get
            Return _document
        End Get
        Friend Set(ByVal value As Document)
            _document = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the same Document instance through the interface type.
    ''' </summary>
    Private ReadOnly Property IFeatureInfo_ParentDocument As IDocumentInfo Implements IFeatureInfo.ParentDocument
        Get
            Return _document
        End Get
    End Property

    Private WithEvents _parameters As ParameterDefinitionCollection
    Public ReadOnly Property Parameters As ParameterDefinitionCollection
        Get
            ' Fill is called on each read, just as for ChildFeatures.
            _parameters.Fill()
            Return _parameters
        End Get
    End Property

    Private _type As FeatureType = Nothing
    Public Property Type As FeatureType
        Get
            Return _type
        End Get
        Friend Set(ByVal value As FeatureType)
            _type = value
        End Set
    End Property

    Public Property IsSuppressed As Boolean
        Get
            Return _isSuppressed
        End Get
        Set(ByVal value As Boolean)
            _isSuppressed = value
        End Set
    End Property

    Public Property NativeIdentifier As Object
        Get
            Return _nativeIdentifier
        End Get
        Set(ByVal value As Object)
            _nativeIdentifier = value
        End Set
    End Property
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Resolves the path to a definition, which may be created on the way, and reads its value with
    ''' no configuration from the Document. An empty path returns Nothing.
    ''' </summary>
    Default Public ReadOnly Property Parameter(ByVal parameterPath As String) As Parameter

        Get
            Dim myParameterInfo As ParameterInfo
            Dim myParameter As Parameter = Nothing

            myParameterInfo = GetParameterDefinition(parameterPath)
            If myParameterInfo Is Nothing Then
                Return myParameter
            End If

            myParameter = Document.ParameterValues(myParameterInfo, Nothing)

            Return myParameter
        End Get
    End Property

    Default Public ReadOnly Property Parameter(ByVal parameterPath As String, ByVal configuration As Configuration) As Parameter
        Get
            ' A missing configuration is handled as the configuration-less lookup.
            If configuration Is Nothing Then
                Return Me(parameterPath)
            End If

            Dim myParameterInfo As ParameterInfo
            Dim myParameter As Parameter = Nothing

            myParameterInfo = GetParameterDefinition(parameterPath)
            If myParameterInfo Is Nothing Or configuration Is Nothing Then
                Return myParameter
            End If

            myParameter = Document.ParameterValues(myParameterInfo, configuration)
            ' Falls back to the configuration-less value when the Document has none for this
            ' configuration. For example, a parameter never overridden in configuration B yields
            ' its default value.
            If myParameter Is Nothing Then
                myParameter = Document.ParameterValues(myParameterInfo, Nothing)
            End If
            Return myParameter
        End Get
    End Property

    ''' <summary>
    ''' Keeps each child's Document and ParentFeature pointing at this feature while it is in the
    ''' collection. It also subscribes to the child's ParameterDeleted so that deletions deep in the
    ''' tree are re-raised from here.
    ''' </summary>
    Private Sub _childFeatures_CollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs) Handles _childFeatures.CollectionChanged
        Select Case e.Action
            Case NotifyCollectionChangedAction.Add, NotifyCollectionChangedAction.Replace
                For Each newFeature As FeatureDefinition In e.NewItems
                    newFeature.Document = Me.Document
                    newFeature.ParentFeature = Me
                    ' Replace is handled only through NewItems here, so a replaced child's handler
                    ' is detached only if the collection also reports it as old items.
                    AddHandler newFeature.ParameterDeleted, AddressOf ParameterDeletedHandler
                Next
            Case NotifyCollectionChangedAction.Remove, NotifyCollectionChangedAction.Reset
                ' A Reset carries no old items.
                If e.OldItems Is Nothing Then Exit Select
                For Each oldFeature As FeatureDefinition In e.OldItems
                    ' The handler is detached before the links are cleared, so a removed child no
                    ' longer forwards deletions to this feature.
                    RemoveHandler oldFeature.ParameterDeleted, AddressOf ParameterDeletedHandler

                    oldFeature.Document = Nothing
                    oldFeature.ParentFeature = Nothing
                Next
        End Select
    End Sub

    Private Sub _parameters_CollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs) Handles _parameters.CollectionChanged
        Select Case e.Action
            Case NotifyCollectionChangedAction.Add, NotifyCollectionChangedAction.Replace
                For Each NewParameter As ParameterInfo In e.NewItems
                    NewParameter.FeatureDefinition = Me
                Next
            Case NotifyCollectionChangedAction.Remove, NotifyCollectionChangedAction.Reset
                If e.OldItems Is Nothing Then Exit Select
                For Each oldParameter As ParameterInfo In e.OldItems
                    ' The event is raised before FeatureDefinition is cleared, so listeners can
                    ' still see which feature owned the parameter.
                    OnParameterDeleted(New ParameterDeletedEventArgs(oldParameter))
                    oldParameter.FeatureDefinition = Nothing
                Next
        End Select
    End Sub

#End Region

#Region "Friend Methods"

    ''' <summary>
    ''' Re-raises a child's deletion as this feature's own, so the event moves one level up for each
    ''' ancestor.
    ''' </summary>
    Friend Sub ParameterDeletedHandler(ByVal sender As Object, ByVal e As ParameterDeletedEventArgs)
        OnParameterDeleted(e)
    End Sub

    Friend Event ParameterDeleted As ParameterDeletedEventHandler
    Friend Sub OnParameterDeleted(ByVal e As ParameterDeletedEventArgs)
        RaiseEvent ParameterDeleted(Me, e)
    End Sub
#End Region

#Region "Friend Methods"
    ''' <summary>
    ''' Invalidates both collections. The next ChildFeatures or Parameters read calls Fill again.
    ''' </summary>
    Public Sub Invalidate()
        _childFeatures.Invalidate()
        _parameters.Invalidate()
    End Sub

    ''' <summary>
    ''' The path is split on '@' and pushed onto a stack, so segments are taken from right to left.
    ''' For "D1@Sketch1@Extrude1", Extrude1 is looked up among this feature's children, then Sketch1
    ''' among Extrude1's children, and D1 is the parameter name.
    ''' </summary>
    Friend Function GetParameterDefinition(ByVal parameterPath As String) As ParameterInfo
        If String.IsNullOrEmpty(parameterPath) Then
            Return Nothing
        End If

        Dim ParameterName As String
        Dim FeatureDef As FeatureDefinition
        ParameterName = parameterPath
        Dim myStack As New Stack(Of String)(ParameterName.Split("@"c))

        FeatureDef = Me
        Dim FeatureName As String

        ' The loop stops when a lookup gives Nothing or only the parameter name is left.
        While (Not FeatureDef Is Nothing) AndAlso (Not myStack.Count = 1)
            FeatureName = myStack.Pop
            FeatureDef = FeatureDef.ChildFeatures(FeatureName)
        End While

        ParameterName = myStack.Pop

        If (FeatureDef Is Nothing) Then
            Return Nothing
        End If

        ' Only user parameters match by name. A parameter of another type with the same name is
        ' ignored, and a new user parameter is created below.
        Dim myParameterDefCollection = FeatureDef.Parameters.Where(Function(p) (p.Name = ParameterName) And (p.Type = ParameterType.UserParameter)).Select(Function(p) (p))
        If myParameterDefCollection.Count > 0 Then
            Return myParameterDefCollection(0)
        End If

        ' The new definition is constructed with this feature but added to the resolved feature's
        ' collection. That collection's Add notification, when raised, reassigns its
        ' FeatureDefinition to the resolved feature.
        Dim myParameterDef = New ParameterInfo(Me, ParameterName, ParameterType.UserParameter)
        FeatureDef.Parameters.Add(myParameterDef)

        Return myParameterDef

    End Function

    ''' <summary>
    ''' Find-or-create by name: returns the first child whose name matches, or else adds a new child
    ''' with that name. An empty name returns Nothing.
    ''' </summary>
    Friend Function GetFeature(ByVal FeatureName As String) As FeatureDefinition
        If FeatureName.Equals(String.Empty) Then
            Return Nothing
        End If


        Dim FilteredFeatures = ChildFeatures.Where(Function(f) f.Name = FeatureName).Select(Function(f) (f))


        If FilteredFeatures.Count > 0 Then
            Return FilteredFeatures(0)
        End If

        Dim NewFeature = New FeatureDefinition(Me)
        NewFeature.Name = FeatureName
        ' Going through ChildFeatures triggers Fill before the Add, and the Add notification sets
        ' the new child's Document and parent links.
        ChildFeatures.Add(NewFeature)

        Return NewFeature
    End Function

#End Region

#Region "Public Overrides"
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Nothing Then
            Return False
        End If

        ' Any IFeatureInfo implementation can compare equal, not only FeatureDefinition.
        If GetType(IFeatureInfo).IsAssignableFrom(obj.GetType) Then
            Dim myFeature As IFeatureInfo = DirectCast(obj, IFeatureInfo)

            If Not _type.Equals(myFeature.Type) Then
                Return False
            End If

            If Not String.Equals(_name, myFeature.Name) Then
                Return False
            End If

            ' Two root features with the same type and name are equal.
            If _parentFeature Is Nothing Then
                If myFeature.ParentFeature Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End If

            ' Recurses up the parent chain, so equality requires matching type and name at every
            ' level up to the root.
            If _parentFeature.Equals(myFeature.ParentFeature) Then
                Return True
            End If
        End If

        Return False
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Combines the type, name and parent hashes with a bitwise Or. The parent hash is itself
        ' recursive, so features that are equal by Equals produce the same value.
        Dim myHash As Integer = _type.GetHashCode

        If Not _name Is Nothing Then
            myHash = myHash Or _name.GetHashCode
        End If

        If Not _parentFeature Is Nothing Then
            myHash = myHash Or _parentFeature.GetHashCode
        End If

        Return myHash
    End Function

#End Region

#Region "IFeatureInfo Interface"
    Private ReadOnly Property IFeatureInfoName As String Implements IFeatureInfo.Name
        Get
            Return _name
        End Get
    End Property

    Private ReadOnly Property IFeatureInfo_NativeIdentifier As Object Implements IFeatureInfo.NativeIdentifier
        Get
            Return _nativeIdentifier
        End Get
    End Property

    Private ReadOnly Property IFeatureInfoParentFeature As IFeatureInfo Implements IFeatureInfo.ParentFeature
        Get
            Return _parentFeature
        End Get
    End Property

    Private ReadOnly Property IFeatureInfoType As FeatureType Implements IFeatureInfo.Type
        Get
            Return _type
        End Get
    End Property

    Private _isSuppressed As Boolean
    Private ReadOnly Property IFeatureInfo_IsSuppressed As Boolean Implements IFeatureInfo.IsSuppressed
        Get
            Return _isSuppressed
        End Get
    End Property

    Private _nativeIdentifier As Object

#End Region

End Class

' Wraps one CAD document, optionally narrowed to a configuration and a component feature, and
' loads it lazily through the DocumentReferenceDictionary of a DocumentManagerMode. Read fetches
' the document and reads the bare-path parent reference first. It then resolves the configuration
' and feature and attaches a Cache whose change feeds go back to that dictionary. ReadComponents
' builds the child list from the configuration's reference reader and from component features, and
' it needs Read to have resolved a configuration. Parameter values are read and written through
' the feature when one was found, otherwise through the document, always for the stored
' configuration name.
Imports System.IO
Imports System.Reactive.Linq
Imports SolbeLia.Interfaces.Application
Imports System.Text
Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.ObveVik.Settings
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Application
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik.Api
    ''' <summary>
    ''' Identity fields are fixed at construction; document, feature, configuration, cache and
    ''' parent stay Nothing until Read succeeds.
    ''' </summary>
    Public Class DocumentReference
        Inherits ObservableBase(Of IFeed)

#Region " Fields "
        Private _mode As DocumentManagerMode
        ''' <summary>
        ''' Taken from the mode, so every reference of the same mode resolves documents, parents and
        ''' children through this one dictionary.
        ''' </summary>
        Private _references As DocumentReferenceDictionary
        Private _fullPath As String
        Private _configurationName As String
        Private _referencedFeatureName As String
        Private _doc As IDocument
        Private _feature As IFeature
        Private _cache As Cache
        ''' <summary>
        ''' Nothing until ReadComponents runs; each run replaces the list.
        ''' </summary>
        Private _childComponents As List(Of DocumentReference)
        Private _parentReference As DocumentReference
        Private _isDisposed As Boolean
        Private _classifications As New Dictionary(Of String, Classification)
        ''' <summary>
        ''' Set once the ParameterValue getter catches a COMException and never cleared in this
        ''' class, so every later read returns Nothing.
        ''' </summary>
        Private _hasLostConnection As Boolean = False
        Private _configuration As IConfiguration
#End Region

#Region " Private Constructors "
        ''' <summary>
        ''' Stores identity only; no CAD call happens until Read. An empty or Nothing configuration
        ''' or feature name means the whole document.
        ''' </summary>
        Friend Sub New(ByVal mode As DocumentManagerMode, ByVal path As String, ByVal referencedConfigurationName As String, ByVal featureName As String)
            _mode = mode
            _references = mode.DocumentReferences
            _fullPath = path
            _configurationName = referencedConfigurationName
            _referencedFeatureName = featureName
        End Sub
#End Region

#Region " Public Properties "
        Public ReadOnly Property Mode() As DocumentManagerMode
            Get
                Return _mode
            End Get
        End Property

        Public ReadOnly Property FullPath() As String
            Get
                Return _fullPath
            End Get
        End Property

        Public ReadOnly Property ConfigurationName() As String
            Get
                Return _configurationName
            End Get
        End Property

        Public ReadOnly Property ReferencedFeatureName() As String
            Get
                Return _referencedFeatureName
            End Get
        End Property

        Public ReadOnly Property Document() As IDocument
            Get
                Return _doc
            End Get
        End Property

        Friend ReadOnly Property Feature() As IFeature
            Get
                Return _feature
            End Get
        End Property

        Public ReadOnly Property Cache() As Cache
            Get
                Return _cache
            End Get
        End Property

        ''' <summary>
        ''' Nothing until ReadComponents has run; a component occurring several times appears that
        ''' many times.
        ''' </summary>
        Public ReadOnly Property ReferencedComponents() As IEnumerable(Of DocumentReference)
            Get
                Return _childComponents
            End Get
        End Property

        Public ReadOnly Property ParentReference() As DocumentReference
            Get
                Return _parentReference
            End Get
        End Property

        ''' <summary>
        ''' Reads _doc directly, so it throws before a successful Read.
        ''' </summary>
        Public ReadOnly Property DocumentType() As DocumentType
            Get
                Return _doc.Type
            End Get
        End Property

        Public ReadOnly Property FileName As String
            Get
                Return System.IO.Path.GetFileName(FullPath)
            End Get
        End Property

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return _isDisposed
            End Get
        End Property

        Public ReadOnly Property Classifications As Dictionary(Of String, Classification)
            Get
                Return _classifications
            End Get
        End Property

        ''' <summary>
        ''' Feature name for component references, otherwise the file name without extension; e.g.
        ''' C:\p\bracket.sldprt gives bracket.
        ''' </summary>
        Public ReadOnly Property Id As String
            Get
                If _feature Is Nothing Then
                    Dim name As String = System.IO.Path.GetFileNameWithoutExtension(_fullPath)
                    Return name
                Else
                    Return _feature.Name
                End If
            End Get
        End Property

        ''' <summary>
        ''' With no feature, part, assembly and drawing map to Body, Component and View; a component
        ''' feature maps to SubComponent; anything else falls through to None. Needs _doc from Read.
        ''' </summary>
        Public ReadOnly Property SelectionType As SelectionType
            Get
                If _doc.IsDisposed() Then
                    Return Nothing
                End If

                If _feature Is Nothing Then
                    Select Case _doc.Type
                        Case DocumentType.Part : Return SelectionType.Body
                        Case DocumentType.Assembly : Return SelectionType.Component
                        Case DocumentType.Drawing : Return SelectionType.View
                    End Select
                Else
                    If _feature.Type = FeatureType.Component Then
                        Return SelectionType.SubComponent
                    End If
                End If

                Return SelectionType.None
            End Get
        End Property

        Public ReadOnly Property HasLostConnection As Boolean
            Get
                Return _hasLostConnection
            End Get
        End Property

        ''' <summary>
        ''' Default property, so ref(path) reads or writes a parameter of the feature or document
        ''' for the stored configuration.
        ''' </summary>
        Default Public Property ParameterValue(ByVal parameterPath As String) As String
            Get
                ' After a lost connection no further CAD calls are made.
                If _hasLostConnection = True Then
                    Return Nothing
                End If

                Dim result As String = String.Empty

                Try
                    Dim parameter As IParameter
                    If _feature Is Nothing Then
                        parameter = _doc.Parameter(parameterPath, _configurationName)
                    Else
                        parameter = _feature.Parameter(parameterPath, _configurationName)
                    End If

                    If (parameter IsNot Nothing) Then
                        result = CStr(parameter.Value)
                    End If
                Catch ex As KeyNotFoundException
                    Return String.Empty
                Catch ex As System.Runtime.InteropServices.COMException
                    Trace.WriteLine(String.Format("DocumentReference {0} lost connection to SolidWorks...", _fullPath))
                    _hasLostConnection = True
                    result = Nothing
                End Try

                Return result
            End Get
            Set(value As String)
                ' The setter has no lost-connection check or exception handling of its own, so COM
                ' and lookup errors reach the caller.
                Dim parameter As IParameter
                If _feature Is Nothing Then
                    parameter = _doc.Parameter(parameterPath, _configurationName)
                Else
                    parameter = _feature.Parameter(parameterPath, _configurationName)
                End If

                If parameter Is Nothing Then
                    Return
                End If

                parameter.Value = value
            End Set
        End Property

        Public ReadOnly Property ReferencedConfiguration As IConfiguration
            Get
                Return _configuration
            End Get
        End Property
#End Region

#Region " Public Methods "
        ''' <summary>
        ''' Does its work only while _doc is Nothing; later calls return True without reloading.
        ''' When the dictionary has no document it returns False and leaves _doc Nothing, so a later
        ''' call tries again.
        ''' </summary>
        Public Function Read() As Boolean
            If _doc Is Nothing Then
                _doc = _references.GetDocument(_fullPath)
                If _doc Is Nothing Then
                    Return False
                End If

                ' The parent is the dictionary's reference for the bare path with no configuration
                ' or feature. If that is this instance, the recursion stops here; otherwise the
                ' parent is read first.
                _parentReference = _references.GetReference(_fullPath, Nothing, Nothing)
                If (_parentReference IsNot Me) Then
                    _parentReference.Read()
                End If

                ' Without a configuration name _configuration stays Nothing and ReadComponents
                ' later returns False.
                If (Not String.IsNullOrEmpty(_configurationName)) Then
                    _configuration = _doc.Configurations(_configurationName)
                End If

                ' A feature name the document lacks is ignored, leaving a document-level reference
                ' whose Id and SelectionType follow the document.
                If (Not String.IsNullOrEmpty(_referencedFeatureName)) AndAlso (_doc.Features.ContainsKey(_referencedFeatureName)) Then
                    _feature = _doc.Features(_referencedFeatureName)
                End If

                ' Built once per reference, because this block runs only while _doc is Nothing;
                ' its change feeds go to HandleCacheItemChangedFeed.
                _cache = New Cache(Me, _references)
                _cache.Subscribe(AddressOf HandleCacheItemChangedFeed)

                Return True
            End If

            Return True
        End Function

        ''' <summary>
        ''' Child order is the configuration's referenced documents first, then component
        ''' references.
        ''' </summary>
        Public Function ReadComponents() As Boolean
            If _configuration Is Nothing Then
                Return False
            End If

            ' Each referenced document becomes the dictionary's reference for its path and
            ' configuration, with no feature.
            Dim references As IEnumerable(Of IDocumentReference) = _configuration.CreateReferenceReader.Read()
            _childComponents = New List(Of DocumentReference)

            For Each reference As IDocumentReference In references
                Dim child As DocumentReference = _references.GetReference(reference.ReferencedDocumentPath, reference.ReferencedConfigurationName, Nothing)

                _childComponents.Add(child)
            Next

            ' Each component feature adds a reference to this same file narrowed to that feature,
            ' InstanceCount times; e.g. InstanceCount 3 adds the same instance three times and 0
            ' adds none. A feature whose Read fails is skipped.
            For Each childFeature As IFeature In _doc.Features.Values
                If (childFeature.Type = FeatureType.Component) Then
                    Dim instanceCount As Integer = CInt(childFeature.Parameter("InstanceCount").Value)
                    Dim componentReference As DocumentReference = Me._references.GetReference(Me.FullPath, Nothing, childFeature.Name)
                    If componentReference.Read() Then
                        For i As Integer = 1 To instanceCount
                            _childComponents.Add(componentReference)
                        Next
                    End If
                End If
            Next

            Return True
        End Function

        ''' <summary>
        ''' The base is disposed before the flag is set, so IsDisposed turns True only after that
        ''' call returns.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)

            _isDisposed = True
        End Sub

        Public Overrides Function ToString() As String
            Dim sb As New StringBuilder

            If (Not String.IsNullOrEmpty(ReferencedFeatureName)) Then
                sb.Append(ReferencedFeatureName)
                sb.Append("@")
            End If

            If (Not String.IsNullOrEmpty(ConfigurationName)) Then
                sb.Append(ConfigurationName)
                sb.Append("@")
            End If

            sb.Append(FileName)

            Return sb.ToString()
        End Function

        ''' <summary>
        ''' On success _doc is replaced by a reader result for the new file while _fullPath is
        ''' unchanged, so FullPath, FileName, Id and Key keep naming the original file.
        ''' </summary>
        Public Function SaveAs(ByVal newFileName As String) As Boolean
            If _doc.SaveAs(newFileName) Then
                _doc = _doc.Context.ContextService.CreateDocumentReader(newFileName).Read()
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Forwards each cache change to the shared dictionary, so notifications from all
        ''' references meet in one place.
        ''' </summary>
        Private Sub HandleCacheItemChangedFeed(ByVal feed As CacheItemValueChangedFeed)
            _references.NotifyCacheItemChanged(feed)
        End Sub

        ''' <summary>
        ''' Built on first access with the same format as ToString. Its parts come only from
        ''' constructor-set fields, so the cached text matches what ToString returns.
        ''' </summary>
        Private _key As String
        Public ReadOnly Property Key As String
            Get
                If _key Is Nothing Then
                    Dim sb As New StringBuilder

                    If (Not String.IsNullOrEmpty(ReferencedFeatureName)) Then
                        sb.Append(ReferencedFeatureName)
                        sb.Append("@")
                    End If

                    If (Not String.IsNullOrEmpty(ConfigurationName)) Then
                        sb.Append(ConfigurationName)
                        sb.Append("@")
                    End If

                    sb.Append(FileName)

                    _key = sb.ToString()
                End If

                Return _key
            End Get
        End Property
#End Region

    End Class
End Namespace

' Provides simple read-only holders for documents, configurations and parameters, plus the
' collection types that adapters return them in. Values are fixed by the constructors and only
' read back through the interface properties. ParameterInfo defines identity by parameter type and
' name, which decides how instances compare with Equals and behave in hash-based collections.
Imports System.Collections.ObjectModel

Public Class DocumentInfo
    Implements IDocumentInfo

    Private _fullPath As String = String.Empty
    Private _documentType As DocumentType = DocumentType.Unknown
    Private _activeConfiguration As String

    Public Sub New(ByVal fullPath As String, ByVal documentType As DocumentType, ByVal activeConfiguration As String)
        _fullPath = fullPath
        _documentType = documentType
        _activeConfiguration = activeConfiguration
    End Sub

    ''' <summary>
    ''' Derived from the stored path on each call. For example, a full path of C:\work\gear.prt
    ''' gives .prt here and gear.prt from FileName.
    ''' </summary>
    Public ReadOnly Property FileExtension() As String Implements IDocumentInfo.FileExtension
        Get
            Return IO.Path.GetExtension(_fullPath)
        End Get
    End Property

    Public ReadOnly Property FileName() As String Implements IDocumentInfo.FileName
        Get
            Return IO.Path.GetFileName(_fullPath)
        End Get
    End Property

    Public ReadOnly Property FullPath() As String Implements IDocumentInfo.FullPath
        Get
            Return _fullPath
        End Get
    End Property

    Public ReadOnly Property Type() As DocumentType Implements IDocumentInfo.Type
        Get
            Return _documentType
        End Get
    End Property

    Public ReadOnly Property ActiveConfiguration() As String Implements IDocumentInfo.ActiveConfiguration
        Get
            Return _activeConfiguration
        End Get
    End Property

End Class

''' <summary>
''' Observable, so bound code is notified of adds and removes, unlike FeatureInfoCollection, which
''' derives from plain Collection.
''' </summary>
Public Class ConfigurationInfoCollection
    Inherits ObservableCollection(Of IConfigurationInfo)

End Class

Public Class ConfigurationInfo
    Implements IConfigurationInfo

    Private _name As String

    Public Sub New(ByVal name As String)
        _name = name
    End Sub

    Public ReadOnly Property Name() As String Implements IConfigurationInfo.Name
        Get
            Return _name
        End Get
    End Property

End Class

Public Class ParameterInfoCollection
    Inherits ObservableCollection(Of IParameterInfo)

End Class

Public Class ParameterInfo
    Implements IParameterInfo

    Private _isConfigurationSpecific As Boolean
    Private _name As String
    Private _fullName As String
    Private _type As ParameterType = ParameterType.Unknown
    Private _nativeIdentifier As Object
    Private _parentFeature As IFeatureInfo

    Public Sub New(ByVal name As String, ByVal fullName As String, ByVal type As ParameterType, ByVal nativeIdentifier As Object, ByVal parentFeature As IFeatureInfo, ByVal isConfigurationSpecific As Boolean)
        _name = name
        _fullName = fullName
        _type = type
        _nativeIdentifier = nativeIdentifier
        _parentFeature = parentFeature
        _isConfigurationSpecific = isConfigurationSpecific
    End Sub

    Public ReadOnly Property IsConfigurationSpecific() As Boolean Implements IParameterInfo.IsConfigurationSpecific
        Get
            Return _isConfigurationSpecific
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements IParameterInfo.Name
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property FullName() As String Implements IParameterInfo.FullName
        Get
            Return _fullName
        End Get
    End Property

    Public ReadOnly Property Type() As ParameterType Implements IParameterInfo.Type
        Get
            Return _type
        End Get
    End Property

    Public ReadOnly Property NativeIdentifier() As Object Implements IParameterInfo.NativeIdentifier
        Get
            Return _nativeIdentifier
        End Get
    End Property

    Public ReadOnly Property ParentFeature() As IFeatureInfo Implements IParameterInfo.ParentFeature
        Get
            Return _parentFeature
        End Get
    End Property

    ''' <summary>
    ''' Two parameters are equal when their Type matches and their names compare equal ordinally and
    ''' case-sensitively; FullName, NativeIdentifier, ParentFeature and the configuration flag are
    ''' ignored. So two parameters named D1 of the same type under different features count as
    ''' equal, and any IParameterInfo implementation can match.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Nothing Then
            Return False
        ElseIf GetType(IParameterInfo).IsAssignableFrom(obj.GetType()) = True Then
            Dim test As IParameterInfo = CType(obj, IParameterInfo)
            If test.Type.Equals(Me._type) = True Then
                If String.Equals(_name, test.Name) = True Then
                    Return True
                Else

                End If
            Else

            End If
        End If

        Return False
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Built from the same two fields that Equals compares, so equal parameters get equal hash
        ' codes. A Nothing name contributes nothing, consistent with Equals, where two Nothing
        ' names also compare equal.
        Dim result As Integer = _type.GetHashCode()

        If _name IsNot Nothing Then
            result = result Or _name.GetHashCode()
        End If

        Return result
    End Function

End Class

Public Class FeatureInfoCollection
    Inherits Collection(Of IFeatureInfo)

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The base Collection wraps the given list rather than copying it, so later changes made
    ''' through either reference are seen by both.
    ''' </summary>
    Public Sub New(ByVal collection As IList(Of IFeatureInfo))
        MyBase.New(collection)
    End Sub

End Class

' Holds a fixed description of a CAD feature: its name, native identifier, type, parent feature,
' owning document and suppression flag. All of these are set only through the constructor and then
' exposed read-only. ToString walks the parent chain to build a readable path. Equals and
' GetHashCode identify a feature by its type, its name and its parent chain.
Imports System.Text

Public Class FeatureInfo
    Implements IFeatureInfo

    Private _name As String
    Private _nativeIdentifier As Object
    Private _type As FeatureType = FeatureType.Unknown
    Private _parentFeature As IFeatureInfo
    Private _parentDocument As IDocumentInfo
    Private _isSuppressed As Boolean

    ''' <summary>
    ''' Leaves the name as an empty string instead of Nothing, the type as Unknown, and every
    ''' reference field as Nothing.
    ''' </summary>
    Public Sub New()
        _name = String.Empty
    End Sub

    Public Sub New(ByVal name As String, ByVal nativeIdentifier As Object, ByVal type As FeatureType, ByVal parentFeature As IFeatureInfo, ByVal parentDocument As IDocumentInfo, ByVal isSuppressed As Boolean)
        Me._name = name
        Me._nativeIdentifier = nativeIdentifier
        Me._type = type
        Me._parentFeature = parentFeature
        Me._parentDocument = parentDocument
        Me._isSuppressed = isSuppressed
    End Sub

    Public ReadOnly Property Name() As String Implements IFeatureInfo.Name
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property NativeIdentifier() As Object Implements IFeatureInfo.NativeIdentifier
        Get
            Return _nativeIdentifier
        End Get
    End Property

    Public ReadOnly Property Type() As FeatureType Implements IFeatureInfo.Type
        Get
            Return _type
        End Get
    End Property

    Public ReadOnly Property ParentFeature() As IFeatureInfo Implements IFeatureInfo.ParentFeature
        Get
            Return Me._parentFeature
        End Get
    End Property

    Public ReadOnly Property ParentDocument() As IDocumentInfo Implements IFeatureInfo.ParentDocument
        Get
            Return Me._parentDocument
        End Get
    End Property

    ''' <summary>
    ''' Appends parents from the nearest outward and the document last. For example, "Hole1" under
    ''' "Pattern" in a document whose FileName is "part" gives "Hole1@Pattern@part".
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim parentInfo = New StringBuilder
        parentInfo.Append(Me._name)
        Dim pf = Me._parentFeature

        While pf IsNot Nothing
            parentInfo.Append("@")
            parentInfo.Append(pf.Name)
            pf = pf.ParentFeature
        End While

        If Me._parentDocument IsNot Nothing Then
            parentInfo.Append("@")
            parentInfo.Append(_parentDocument.FileName)
        End If

        Return parentInfo.ToString
    End Function

    ''' <summary>
    ''' The native identifier, parent document and suppression flag are not compared, so the same
    ''' feature path in two documents counts as equal.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Nothing Then
            Return False
        End If

        If GetType(IFeatureInfo).IsAssignableFrom(obj.GetType) Then
            Dim other = DirectCast(obj, IFeatureInfo)
            ' Parent equality recurses through each parent's own Equals, comparing the whole chain
            ' up to the root.
            Return other.Type.Equals(Me._type) AndAlso String.Equals(Me._name, other.Name) _
                    AndAlso If(Me._parentFeature Is Nothing, other.ParentFeature Is Nothing, Me._parentFeature.Equals(other.ParentFeature))
        End If

        Return False
    End Function

    ''' <summary>
    ''' Uses only the fields Equals compares, so equal features get equal hash codes.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Dim h = _type.GetHashCode()
        If Me._name IsNot Nothing Then h = h Or _name.GetHashCode()
        If Me._parentFeature IsNot Nothing Then h = h Or Me._parentFeature.GetHashCode()

        Return h
    End Function

    Public ReadOnly Property IsSuppressed() As Boolean Implements IFeatureInfo.IsSuppressed
        Get
            Return _isSuppressed
        End Get
    End Property
End Class

' Describes one parameter of a CAD feature, identified by its parameter type, name and owning
' feature. Equals and GetHashCode both work on that triple. ShortName, Path, ParameterDataType and
' the hash are computed on first use and cached in fields. ParameterDeletedEventArgs carries one
' of these objects as event data.
Partial Public Class ParameterInfo
    Implements Interfaces.Cad.IParameterInfo

    Private _shortName As String

    Private _hash As Integer?

    Private _name As String

    Private _nativeIdentifier As Object

    Private _parameterDataType As Type

    Private _parameterType As Interfaces.Cad.ParameterType

    Private _feature As Interfaces.Cad.IFeature

    Private _path As String

    Sub New(ByVal parentFeature As Interfaces.Cad.IFeature, ByVal type As Interfaces.Cad.ParameterType)
        _feature = parentFeature
        ' With no explicit name, the enum member name is used, e.g. ParameterType.LinearDimension
        ' gives "LinearDimension".
        _name = [Enum].GetName(GetType(Interfaces.Cad.ParameterType), type)
        _parameterType = type
    End Sub

    Sub New(ByVal parentFeature As Interfaces.Cad.IFeature, ByVal type As Interfaces.Cad.ParameterType, ByVal name As String)
        _feature = parentFeature
        _name = name
        _parameterType = type
    End Sub

    ReadOnly Property ShortName As String
        Get
            If _shortName Is Nothing Then
                ' E.g. name "D1" on feature "Sketch1" gives "D1@Sketch1"; the text is cached, so a
                ' later feature rename is not reflected, and a Nothing feature throws here.
                _shortName = $"{_name}@{_feature.Name}"
            End If
            Return _shortName
        End Get
    End Property

    ''' <summary>
    ''' Maps each known parameter type to its CLR value type; any type not listed falls through to
    ''' Object.
    ''' </summary>
    Protected Function GetDefaultDataType(ByVal parameterTpe As Interfaces.Cad.ParameterType) As Type
        Select Case parameterTpe
            Case Interfaces.Cad.ParameterType.LinearDimension, Interfaces.Cad.ParameterType.AngularDimension
                Return GetType(Double)
            Case Interfaces.Cad.ParameterType.InstanceCount
                Return GetType(Integer)
            Case Interfaces.Cad.ParameterType.CustomProperty, Interfaces.Cad.ParameterType.SummaryInfo
                Return GetType(String)
            Case Interfaces.Cad.ParameterType.SuppressionState
                Return GetType(Boolean)
            Case Interfaces.Cad.ParameterType.ReferencedDocumentName, Interfaces.Cad.ParameterType.ReferencedConfigurationName
                Return GetType(String)
            Case Interfaces.Cad.ParameterType.Material
                Return GetType(String)

        End Select
        Return GetType(Object)
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Nothing Then Return False
        ' Accepts any IParameterInfo implementation, so a different class with the same type, name
        ' and feature counts as equal.
        If GetType(Interfaces.Cad.IParameterInfo).IsAssignableFrom(obj.GetType) = True Then
            With CType(obj, Interfaces.Cad.IParameterInfo)
                If .ParameterType.Equals(Me.ParameterType) Then
                    If String.Equals(_name, .Name) Then
                        ' A missing feature matches only another missing feature; otherwise the
                        ' features' own Equals decides.
                        If _feature Is Nothing Then
                            If .Feature Is Nothing Then
                                Return True
                            End If
                        Else
                            If _feature.Equals(.Feature) Then
                                Return True
                            End If
                        End If
                    End If
                End If
            End With
        End If

        Return False
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' The hash is computed once and cached in _hash, so later calls return the first result.
        If Not _hash Is Nothing Then Return _hash
        ' Or-combines type, name and feature hashes; a Nothing name or feature simply adds
        ' nothing.
        Dim result As Integer = ParameterType.GetHashCode

        If Not _name Is Nothing Then
            result = result Or _name.GetHashCode
        End If
        If Not _feature Is Nothing Then
            result = result Or _feature.GetHashCode
        End If
        _hash = result
        Return result
    End Function

    ReadOnly Property Name As String Implements Interfaces.Cad.IParameterInfo.Name
        Get
            Return _name
        End Get
    End Property

    ReadOnly Property NativeIdentifier As Object Implements Interfaces.Cad.IParameterInfo.NativeIdentifier
        Get
            Return _nativeIdentifier
        End Get
    End Property

    Overridable ReadOnly Property ParameterDataType As Type Implements Interfaces.Cad.IParameterInfo.ParameterDataType
        Get
            If _parameterDataType Is Nothing Then
                _parameterDataType = GetDefaultDataType(ParameterType)
            End If
            Return _parameterDataType
        End Get
    End Property

    Overridable ReadOnly Property ParameterType As Interfaces.Cad.ParameterType Implements Interfaces.Cad.IParameterInfo.ParameterType
        Get
            Return _parameterType
        End Get
    End Property

    ReadOnly Property Feature As Interfaces.Cad.IFeature Implements Interfaces.Cad.IParameterInfo.Feature
        Get
            Return _feature
        End Get
    End Property

    ReadOnly Property Path As String Implements Interfaces.Cad.IParameterInfo.Path
        Get
            If _path Is Nothing Then
                Dim sb As New System.Text.StringBuilder
                Dim feature As Interfaces.Cad.IFeature = Me.Feature
                ' Do...Loop Until runs at least once, so Feature must not be Nothing; it walks up
                ' the parents, e.g. "D1" on "Sketch1" under "Part1" gives "D1@Sketch1@Part1".
                Do
                    sb.Append("@")
                    sb.Append(feature.Name)
                    feature = feature.ParentFeature
                Loop Until feature Is Nothing
                ' The name is inserted only after the walk, so it ends up in front of the
                ' "@feature" chain.
                sb.Insert(0, _name)
                _path = sb.ToString
            End If
            Return _path
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Name
    End Function

    Private _isDisposed As Boolean

    ReadOnly Property IsDisposed As Boolean Implements Interfaces.Cad.IParameterInfo.IsDisposed, Interfaces.Cad.IDisposableObject.IsDisposed
        Get
            Return _isDisposed
        End Get
    End Property

    ''' <summary>
    ''' Only records the disposed state; no fields are cleared.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If _isDisposed = False Then
        End If
        _isDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Call the sub that will do the clean up
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class

''' <summary>
''' Event data that carries the ParameterInfo being deleted.
''' </summary>
Friend Class ParameterDeletedEventArgs
    Inherits EventArgs

    Private _parameter As ParameterInfo

    Friend Sub New(ByVal parameter As ParameterInfo)
        _parameter = parameter
    End Sub

    Friend ReadOnly Property Parameter As ParameterInfo
        Get
            Return _parameter
        End Get
    End Property
End Class

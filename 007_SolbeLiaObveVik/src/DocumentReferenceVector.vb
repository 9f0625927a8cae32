' Identifies a document by its lower-cased path, a configuration name and a feature name, so it
' can serve as a value key. Equality compares all three strings. The hash is computed on first use
' and cached in a nullable field, and each property setter clears that cache so the next call
' recomputes it.
Namespace SolbeLia.ObveVik

Public Structure DocumentReferenceVector
    Private _path As String
    Private _configurationName As String
    Private _featureName As String
    Private _hash As Integer?


    Friend Sub New(path As String, configurationName As String, featureName As String)
        Me._path = path.ToLower
        Me._configurationName = configurationName
        ' Null names become empty, so Equals treats a missing name and an empty one alike.
        If Me._configurationName Is Nothing Then Me._configurationName = String.Empty
        Me._featureName = featureName
        If Me._featureName = Nothing Then Me._featureName = String.Empty
    End Sub


    Public Property Path As String
        Get
            Return Me._path
        End Get
        Set(value As String)
            Me._path = value
            Me._hash = Nothing
        End Set
    End Property


    Public Property ConfigurationName As String
        Get
            Return Me._configurationName
        End Get
        Set(value As String)
            Me._configurationName = If(value, String.Empty)
            Me._hash = Nothing
        End Set
    End Property


    Public Property FeatureName As String
        Get
            Return Me._featureName
        End Get
        Set(value As String)
            Me._featureName = If(value, String.Empty)
            Me._hash = Nothing
        End Set
    End Property


    Public Overrides Function GetHashCode() As Integer
        If Not Me._hash.HasValue Then
            Dim value As Integer = Me._path.GetHashCode
            ' Empty names are skipped; the parts are combined with bitwise Or, so path hash 5
            ' (0101) and configuration hash 3 (0011) give 7 (0111).
            If Not String.IsNullOrEmpty(Me._configurationName) Then
                value = value Or Me._configurationName.GetHashCode
            End If
            If Not String.IsNullOrEmpty(Me._featureName) Then
                value = value Or Me._featureName.GetHashCode
            End If
            Me._hash = value
        End If
        Return Me._hash.Value
    End Function


    Public Overrides Function Equals(obj As Object) As Boolean
        If Not TypeOf obj Is DocumentReferenceVector Then Return False
        Dim otherVector As DocumentReferenceVector = DirectCast(obj, DocumentReferenceVector)
        ' String.Equals compares ordinally and is case-sensitive, so names that differ only by
        ' case give distinct vectors.
        If Not String.Equals(Me._path, otherVector._path) Then Return False
        If Not String.Equals(Me._configurationName, otherVector._configurationName) Then Return False
        If Not String.Equals(Me._featureName, otherVector._featureName) Then Return False
        Return True
    End Function

End Structure

End Namespace

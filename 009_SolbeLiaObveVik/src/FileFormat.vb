' Describes an export file type by name, extension and version, and gives it two text forms.
' ToString gives the display label, and ToString(Nothing) gives a pipe-joined key that Equals,
' GetHashCode and TryParse all rely on. TryParse reads that key back, so a format written with
' ToString(Nothing) and parsed again yields the same three fields.
Namespace SolbeLia.ObveVik
    Public Class FileFormat

        Public Sub New()

        End Sub

        Public Sub New(name As String, fileExtension As String, version As String)
            Me.Name = name
            Me.FileExtension = fileExtension
            Me.Version = version
        End Sub

        Public Overloads Function ToString(formatProvider As IFormatProvider) As String
            ' Produces the key form, which is Filter followed by the version: Name "Drawing",
            ' FileExtension ".dxf" and Version "v1" give "Drawing (*.dxf)|*.dxf|v1".
            Return String.Format("{0}|{1}", Filter, Version)
        End Function

        Public Overrides Function ToString() As String
            Return String.Format("{0} (*{1})", Name, FileExtension)
        End Function

        Public Overloads Overrides Function GetHashCode() As Integer
            ' The hash is built from the key string on first use and then reused, which matches
            ' Equals, since Equals compares the same key.
            If Not _hash.HasValue Then
                _hash = ToString(Nothing).GetHashCode()
            End If
            Return _hash.Value
        End Function

        Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim f As FileFormat = TryCast(obj, FileFormat)
            If f Is Nothing Then
                Return False
            Else
                Return String.Equals(Me.ToString(Nothing), f.ToString(Nothing))
            End If
        End Function

        Public Name As String

        Public FileExtension As String

        Public Version As String

        Public ReadOnly Property Filter() As String
            Get
                Return String.Format("{0} (*{1})|*{1}", Name, FileExtension)
            End Get
        End Property

        Private _hash As Integer?

        Public Shared Function TryParse(value As String, ByRef result As FileFormat) As Boolean
            If String.IsNullOrEmpty(value) Then
                Return False
            End If
            ' Splitting the example key gives "Drawing (*.dxf)", "*.dxf" and "v1". The name is cut
            ' before the parenthesis and trimmed, the leading star is dropped from the extension,
            ' and the third part becomes the version, which stays empty when there are only two
            ' parts.
            If value.Contains("|") Then
                Dim parts As String() = value.Split("|"c)
                Dim name As String = parts(0)
                If name.Contains("(") Then
                    name = name.Substring(0, name.IndexOf("("c))
                End If
                name = name.Trim()
                Dim fileExt As String = parts(1)
                If fileExt.StartsWith("*") Then
                    fileExt = fileExt.Substring(1)
                End If
                If fileExt.EndsWith(")") Then
                    fileExt = fileExt.Substring(0, fileExt.Length - 1)
                End If
                Dim version As String = String.Empty
                If parts.Count() > 2 Then
                    version = parts(2)
                End If
                result = New FileFormat() With {
                    .Name = name,
                    .FileExtension = fileExt,
                    .Version = version
                }
                Return True
            Else
                Return False
            End If
        End Function

    End Class
End Namespace

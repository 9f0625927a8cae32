''' <summary>
''' The version of a family of XML documents, written as Major.Minor.Build, as in the schema file
''' name "ReleaseNotes.1.1.0.xsd".
''' </summary>
Public Class DocumentVersion
    Private _major As Integer
    Private _minor As Integer
    Private _build As Integer

    Public Sub New(major As Integer, minor As Integer, build As Integer)
        _major = major
        _minor = minor
        _build = build
    End Sub

    Public Overrides Function ToString() As String
        Return String.Format(Globalization.CultureInfo.InvariantCulture, "{0}.{1}.{2}", _major, _minor, _build)
    End Function
End Class

''' <summary>
''' Wraps an IEdmVersion8 and exposes its number, its date, and that date as a Windows file time.
''' DerivedBomVersion is a plain holder that pairs a BOM name with a file version number and a BOM
''' view version.
''' </summary>
<CLSCompliant(False)>
Public Class FileVersion
    Private _reference As EPDM.Interop.epdm.IEdmVersion8
    ''' <summary>
    ''' Only the version reference is kept; the file argument is not stored.
    ''' </summary>
    Public Sub New(version As EPDM.Interop.epdm.IEdmVersion8, file As File)
        Me._reference = version
    End Sub

    Public ReadOnly Property Reference As EPDM.Interop.epdm.IEdmVersion8
        Get
            Return _reference
        End Get
    End Property
    Public ReadOnly Property VersionDate As Date
        Get
            Return CDate(_reference.VersionDate)
        End Get
    End Property
    ''' <summary>
    ''' CDate yields a date of unspecified kind, which ToFileTime treats as local time before
    ''' converting it to 100-nanosecond ticks since 1601 UTC.
    ''' </summary>
    Public ReadOnly Property VersionTimeStamp As Long
        Get
            Return VersionDate.ToFileTime()
        End Get
    End Property

    Public ReadOnly Property VersionNumber As Integer
        Get
            Return Me.Reference.VersionNo
        End Get
    End Property

End Class

<CLSCompliant(False)>
Public Class DerivedBomVersion
    Public Property BomName As String

    Public FileVersionNumber As Integer
    Public BomViewVersion As File.BomViewVersion
End Class

''' <summary>
''' None when the loaded document already had the current version.
''' </summary>
Public Enum ConversionLevel
    None = 0
    Converted = 1
End Enum

''' <summary>
''' What a load did to bring the document to the current version.
''' </summary>
Public Class ConversionResult
    Private _conversionLevel As ConversionLevel
    Private _currentVersion As DocumentVersion

    Friend Sub New(conversionLevel As ConversionLevel, currentVersion As DocumentVersion)
        _conversionLevel = conversionLevel
        _currentVersion = currentVersion
    End Sub

    Public ReadOnly Property ConversionLevel As ConversionLevel
        Get
            Return _conversionLevel
        End Get
    End Property

    ''' <summary>
    ''' The version the document has after the load.
    ''' </summary>
    Public ReadOnly Property CurrentVersion As DocumentVersion
        Get
            Return _currentVersion
        End Get
    End Property
End Class

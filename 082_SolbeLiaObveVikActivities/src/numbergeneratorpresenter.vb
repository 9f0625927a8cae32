''' <summary>
''' Wraps one NumberGeneratorSectionBase and exposes its Id and a Name built with String.Format, so
''' a Nothing name becomes an empty string. It also exposes the section itself for callers that need
''' the underlying object.
''' </summary>
Public Class NumberGeneratorPresenter

    Friend Sub New(section As NumberGeneratorSectionBase)
        _numberGeneratorSection = section
    End Sub
    Public ReadOnly Property Id As String
        Get
            Return _numberGeneratorSection.Id
        End Get
    End Property
    Public ReadOnly Property Name As String
        Get
            Return String.Format("{0}", _numberGeneratorSection.Name)
        End Get
    End Property
    Public ReadOnly Property NumberGeneratorSection As NumberGeneratorSectionBase
        Get
            Return _numberGeneratorSection
        End Get
    End Property
    Private _numberGeneratorSection As NumberGeneratorSectionBase

End Class

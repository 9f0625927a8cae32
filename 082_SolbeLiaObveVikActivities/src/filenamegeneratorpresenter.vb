''' <summary>
''' Wraps one FileNameDefinitionSection and exposes its Id, its Name for display, and the section
''' itself. Name goes through String.Format, so a Nothing name yields an empty string.
''' </summary>
Public Class FilenameGeneratorPresenter

    Friend Sub New(section As FileNameDefinitionSection)
        _section = section
    End Sub
    Public ReadOnly Property Id As String
        Get
            Return _section.Id
        End Get
    End Property
    Public ReadOnly Property Name As String
        Get
            Return String.Format("{0}", _section.Name)
        End Get
    End Property
    Public ReadOnly Property Section As FileNameDefinitionSection
        Get
            Return _section
        End Get
    End Property
    Private _section As FileNameDefinitionSection

End Class

''' <summary>
''' Wraps a DirectoryNameDefinitionSection for display, exposing its Id, its Name as a string and
''' the section itself. The Friend constructor means instances come from inside this assembly, such
''' as from DirectoryNameGeneratorProxy.GetGenerators.
''' </summary>
Public Class DirectoryNameGeneratorPresenter
    Private _section As DirectoryNameDefinitionSection

    Friend Sub New(section As DirectoryNameDefinitionSection)
        _section = section
    End Sub

#Region "Properties"
    Public ReadOnly Property Id() As String
        Get
            Return _section.Id
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return $"{_section.Name}"
        End Get
    End Property

    Public ReadOnly Property Section() As DirectoryNameDefinitionSection
        Get
            Return _section
        End Get
    End Property
#End Region
End Class

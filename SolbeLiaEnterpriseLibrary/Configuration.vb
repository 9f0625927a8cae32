Imports System.Reflection
Imports Microsoft.Practices.Unity.Configuration

''' <summary>
''' Reads the configuration file of an assembly (the <c>.config</c> file beside it, so that an
''' add-in loaded by another program reads its own file) and registers the types of its
''' <c>unity</c> section in <see cref="Unity.CurrentContainer"/>.
''' </summary>
Public NotInheritable Class Configuration

    Private Sub New()
    End Sub

    Public Shared Sub Load(assembly As Assembly)
        Dim config = System.Configuration.ConfigurationManager.OpenExeConfiguration(assembly.Location)
        Dim section = TryCast(config.GetSection(UnityConfigurationSection.SectionName), UnityConfigurationSection)
        ' A file without a unity section leaves the container as it is.
        If section IsNot Nothing Then
            section.Configure(Unity.CurrentContainer)
        End If
    End Sub

End Class

Imports System.Runtime.CompilerServices
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Looks a mode up among the application's available modes by its type.
''' </summary>
Friend Module ApplicationModeDescriptorExtensions

    ''' <summary>
    ''' The descriptor of the given mode type or of a mode derived from it; Nothing when there is
    ''' none.
    ''' </summary>
    <Extension>
    Public Function Item(modes As IEnumerable(Of IApplicationModeDescriptor), modeType As Type) As IApplicationModeDescriptor
        Return modes.FirstOrDefault(Function(d) modeType.IsAssignableFrom(d.ModeType))
    End Function

End Module

Imports System.Runtime.CompilerServices
Imports SolbeLia.Interfaces.Application

Namespace Extensions

    ''' <summary>
    ''' Looks a mode up among the available modes by its type.
    ''' </summary>
    Public Module ApplicationModeDescriptorExtensions

        ''' <summary>
        ''' The descriptor of the given mode type or of a mode derived from it; Nothing when there is
        ''' none.
        ''' </summary>
        <Extension>
        Public Function Item(modes As IEnumerable(Of IApplicationModeDescriptor), modeType As Type) As IApplicationModeDescriptor
            Return modes.FirstOrDefault(Function(d) modeType.IsAssignableFrom(d.ModeType))
        End Function

    End Module

End Namespace

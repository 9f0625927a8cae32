Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

''' <summary>
''' Offers the sequencers declared in the application's assembly: the classes marked with
''' ApplicationSequencerAttribute.
''' </summary>
Public Class ApplicationSequencerFactory
    Implements IApplicationSequencerFactory

    Private ReadOnly _application As IApplication
    Private _descriptors As ApplicationSequencerDescriptor()

    Public Sub New(application As IApplication)
        _application = application
    End Sub

    Public Sub Initialize() Implements IApplicationSequencerFactory.Initialize
        Dim types As Type()
        Try
            types = _application.GetType().Assembly.GetTypes()
        Catch ex As Reflection.ReflectionTypeLoadException
            types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
        End Try
        _descriptors = (From t In types
                        Where IsSequencer(t)
                        Select New ApplicationSequencerDescriptor(_application, t)).ToArray()
    End Sub

    Private Shared Function IsSequencer(t As Type) As Boolean
        Try
            Return Not t.IsAbstract AndAlso GetType(IApplicationSequencer).IsAssignableFrom(t) AndAlso
                   t.GetCustomAttributes(GetType(ApplicationSequencerAttribute), False).Any()
        Catch ex As TypeLoadException
            ' Types over a framework the runtime lacks (workflow designers) can't be offered.
            Return False
        End Try
    End Function

    Public Function GetAvailableSequencers() As IApplicationSequencerDescriptor() Implements IApplicationSequencerFactory.GetAvailableSequencers
        Return _descriptors.Cast(Of IApplicationSequencerDescriptor)().ToArray()
    End Function

    Public Function CreateSequencer(key As String) As IApplicationSequencer Implements IApplicationSequencerFactory.CreateSequencer
        Dim descriptor = _descriptors.FirstOrDefault(Function(d) d.Key = key)
        If descriptor Is Nothing Then Return Nothing
        Return CType(Activator.CreateInstance(descriptor.SequencerType, _application), IApplicationSequencer)
    End Function

End Class

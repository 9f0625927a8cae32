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
        _descriptors = (From t In _application.GetType().Assembly.GetTypes()
                        Where Not t.IsAbstract AndAlso GetType(IApplicationSequencer).IsAssignableFrom(t) AndAlso
                              t.GetCustomAttributes(GetType(ApplicationSequencerAttribute), False).Any()
                        Select New ApplicationSequencerDescriptor(_application, t)).ToArray()
    End Sub

    Public Function GetAvailableSequencers() As IApplicationSequencerDescriptor() Implements IApplicationSequencerFactory.GetAvailableSequencers
        Return _descriptors.Cast(Of IApplicationSequencerDescriptor)().ToArray()
    End Function

    Public Function CreateSequencer(key As String) As IApplicationSequencer Implements IApplicationSequencerFactory.CreateSequencer
        Dim descriptor = _descriptors.FirstOrDefault(Function(d) d.Key = key)
        If descriptor Is Nothing Then Return Nothing
        Return CType(Activator.CreateInstance(descriptor.SequencerType, _application), IApplicationSequencer)
    End Function

End Class

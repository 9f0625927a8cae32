Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.Library.Application

    ''' <summary>
    ''' Descriptor for an application sequence.
    ''' </summary>
    Public Class ApplicationSequencerDescriptor
        Implements IApplicationSequencerDescriptor

        Private ReadOnly _sequencerType As Type
        Private ReadOnly _application As IApplication
        Private ReadOnly _sequencerAttribute As ApplicationSequencerAttribute

        ''' <summary>
        ''' Initializes a new instance of <see cref="ApplicationSequencerDescriptor"/>.
        ''' </summary>
        ''' <param name="application">The application.</param>
        ''' <param name="sequencerType">Type for the mode.</param>
        Public Sub New(application As IApplication, sequencerType As Type)
            _application = application
            _sequencerType = sequencerType
            ' Passing False means the attribute must be declared on the sequencer type itself; an
            ' attribute on a base class is not found.
            Dim modeAttributes() As Object = _sequencerType.GetCustomAttributes(GetType(ApplicationSequencerAttribute), False)
            ' First throws InvalidOperationException when the attribute is absent, so an unmarked
            ' type fails when the descriptor is built.
            _sequencerAttribute = DirectCast(modeAttributes.First(), ApplicationSequencerAttribute)
        End Sub

        ''' <summary>
        ''' Gets the type for the mode.
        ''' </summary>
        ''' <value>
        ''' The type for the mode.
        ''' </value>
        Public ReadOnly Property SequencerType As Type Implements IApplicationSequencerDescriptor.SequencerType
            Get
                Return _sequencerType
            End Get
        End Property

        ''' <summary>
        ''' Gets the ID of the mode.
        ''' </summary>
        Public ReadOnly Property Key As String Implements IApplicationSequencerDescriptor.Key
            Get
                ' A missing or empty attribute key falls back to the full type name, so class Draw
                ' in namespace A.B gets the key "A.B.Draw".
                If String.IsNullOrEmpty(_sequencerAttribute.Key) Then
                    Return _sequencerType.FullName
                Else
                    Return _sequencerAttribute.Key
                End If
            End Get
        End Property

        ''' <summary>
        ''' Gets the application.
        ''' </summary>
        Friend ReadOnly Property Application As IApplication
            Get
                Return _application
            End Get
        End Property

        ''' <summary>
        ''' Gets the mode attributes.
        ''' </summary>
        Public ReadOnly Property ModeAttribute As ApplicationSequencerAttribute
            Get
                Return _sequencerAttribute
            End Get
        End Property

        ''' <summary>
        ''' Creates an instance of the mode type.
        ''' </summary>
        ''' <returns>The instance of the mode type.</returns>
        Friend Function CreateSequencerInstance() As IApplicationSequencer
            ' The type needs a public constructor taking exactly one IApplication. Constructors
            ' are not inherited, so each derived sequencer must declare its own; without one
            ' GetConstructor returns Nothing and Invoke throws. Each call creates a new instance.
            Return DirectCast(_sequencerType.GetConstructor(New Type() {GetType(IApplication)}).Invoke(New Object() {_application}), IApplicationSequencer)
        End Function

        ''' <summary>
        ''' Gets the name of the application sequencer descriptor.
        ''' </summary>
        Public ReadOnly Property Name As String Implements IApplicationSequencerDescriptor.Name
            Get
                ' This is the short type name, unlike the Key fallback, so same-named classes in
                ' different namespaces share a Name.
                Return _sequencerType.Name
            End Get
        End Property

        ''' <summary>
        ''' Gets the description of the application sequencer descriptor.
        ''' </summary>
        Public ReadOnly Property Description As String Implements IApplicationSequencerDescriptor.Description
            Get
                Return String.Empty
            End Get
        End Property

    End Class

End Namespace

' Supplies the next number from a generator, looked up by reference name in the root section's
' NumberGenerators. The generator is created lazily on the first GetNextNumber call. If the
' reference is empty or not found, each call repeats the lookup and returns an empty string.
Namespace SolbeLia.ObveVik
    Partial Public Class NumberSequenceValueProvider
        Implements INumberSequenceDefaultValueProvider

        ''' <summary>
        ''' Key into RootSection.NumberGenerators. Empty or null means no generator.
        ''' </summary>
        Private _numberGeneratorRef As String

        Private _generator As NumberGenerator.NumberGeneratorBase

        Public ReadOnly Property IsInitialized As Boolean
            Get
                Return _generator IsNot Nothing
            End Get
        End Property

        Public Sub InitGenerator()
            If Not String.IsNullOrEmpty(_numberGeneratorRef) Then
                ' The lookup happens only when the reference is non-empty. A missing entry leaves
                ' _generator as Nothing.
                Dim gen = _section.RootSection.NumberGenerators(_numberGeneratorRef)
                If gen IsNot Nothing Then
                    _generator = gen.CreateGenerator()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Stores only the reference and the section. Nothing is resolved until GetNextNumber or
        ''' InitGenerator runs.
        ''' </summary>
        Sub New(numberGeneratorRef As String, section As VariableSection)
            _numberGeneratorRef = numberGeneratorRef
            _section = section
        End Sub

        Public Function GetNextNumber() As String Implements INumberSequenceDefaultValueProvider.GetNextNumber
            If Not Me.IsInitialized Then
                Me.InitGenerator()
            End If
            If _generator Is Nothing Then
                ' Happens when initialization could not find a generator.
                Return String.Empty
            End If
            Return _generator.GetNextNumber()
        End Function

    End Class
End Namespace

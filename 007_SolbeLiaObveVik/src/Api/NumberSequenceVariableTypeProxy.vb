' Supplies numbers for a variable from a named generator. The constructor finds the generator
' named by NumberGeneratorRef in the profile root's NumberGenerators and creates an instance.
' After that, each call to GetNextNumber overwrites the variable's value with the next number.
Imports SolbeLia.ObveVik.Api
Imports SolbeLia.ObveVik.Profile

Namespace SolbeLia.ObveVik.Api
Public Class NumberSequenceVariableTypeProxy
    Inherits VariableTypeProxy

    Public ReadOnly Property SequenceType() As NumberSequenceVariableType
        Get
            Return Variable.Definition.VariableType
        End Get
    End Property

    Private _generator As NumberGenerator.NumberGeneratorBase

    Public Sub GetNextNumber()
        Variable.Value = _generator.GetNextNumber()
    End Sub

    Friend Sub New(ByVal variable As VariableProxy)
        MyBase.New(variable)
        Dim generatorRef As String = String.Empty
        ' Any failure here surfaces as NumberSequenceVariableException, carrying the generator
        ' name and the original exception. This includes Definition not being a ProfileSection for
        ' the DirectCast.
        Try

            generatorRef = SequenceType.NumberGeneratorRef
            _generator = DirectCast(variable.Definition, ProfileSection).Root.NumberGenerators.GetGenerator(generatorRef).CreateGenerator()
        Catch ex As Exception
            Throw New NumberSequenceVariableException("Could not create number generator: " & generatorRef, ex)

        End Try

    End Sub

    Public Class NumberSequenceVariableException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub
    End Class

End Class
End Namespace

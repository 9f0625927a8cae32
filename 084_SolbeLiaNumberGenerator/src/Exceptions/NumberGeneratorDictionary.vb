Imports System.Runtime.Serialization

Namespace Exceptions

    ''' <summary>
    ''' All of these derive from NumberGeneratorException, so callers can catch every generator
    ''' failure in one handler.
    ''' </summary>
    <Serializable>
    Public Class NoFileNameException : Inherits NumberGeneratorException

        '''<Summary>
        ''' This is the constructor that is called when the exception is to
        ''' be raised. It takes the message and associates it with this exception
        ''' as well as passing it to the base exception class.
        '''</Summary>
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal inner As System.Exception)
            MyBase.New(message, inner)
        End Sub

    End Class

    ''' <summary>
    ''' Raised by IncrementValue when the upper bound is below the lower bound or the next value
    ''' would pass it.
    ''' </summary>
    <Serializable>
    Public Class UpperBoundException : Inherits NumberGeneratorException

        '''<Summary>
        ''' This is the constructor that is called when the exception is to
        ''' be raised. It takes the message and associates it with this exception
        ''' as well as passing it to the base exception class.
        '''</Summary>
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal inner As System.Exception)
            MyBase.New(message, inner)
        End Sub

    End Class

    ''' <summary>
    ''' Raised by GetCounter when no row, or more than one row, has the requested name.
    ''' </summary>
    <Serializable>
    Public Class CounterNotFoundException : Inherits NumberGeneratorException

        '''<Summary>
        ''' This is the constructor that is called when the exception is to
        ''' be raised. It takes the message and associates it with this exception
        ''' as well as passing it to the base exception class.
        '''</Summary>
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal inner As System.Exception)
            MyBase.New(message, inner)
        End Sub

    End Class

End Namespace

''' <summary>
''' Generators keyed by string. The protected constructor lets binary deserialization rebuild
''' the dictionary's contents.
''' </summary>
<Serializable>
Public Class NumberGeneratorDictionary : Inherits Dictionary(Of String, SolbeLia.Interfaces.Cad.INumberGenerator)
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Friend, so only this assembly creates instances.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Commit and Rollback go to the generators that keep the numbers they hand out reserved
    ''' until one of the two decides (LegacyNumberGenerator); the others need neither.
    ''' </summary>
    Public Sub Commit()
        For Each generator In Me.Values.OfType(Of LegacyNumberGenerator)()
            generator.Commit()
        Next
    End Sub

    Public Sub Rollback()
        For Each generator In Me.Values.OfType(Of LegacyNumberGenerator)()
            generator.Rollback()
        Next
    End Sub
End Class

' Declares a workflow activity delegate whose handler receives one double input.
Imports System.Activities

Namespace SolbeLia.ObveVik.Activities
    Public Class ConversionResultDelegate
        Inherits ActivityDelegate

        ''' <summary>
        ''' Lets the handler read the double supplied when the delegate is invoked.
        ''' </summary>
        Public Property Result As DelegateInArgument(Of Double)

    End Class
End Namespace

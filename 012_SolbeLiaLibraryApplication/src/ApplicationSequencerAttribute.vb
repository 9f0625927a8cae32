Namespace Global.SolbeLia.Interfaces.Application

    ''' <summary>
    ''' Marks an application sequencer and gives the key it is run by.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class)>
    Public Class ApplicationSequencerAttribute
        Inherits Attribute

        Public Sub New(key As String)
            Me.Key = key
        End Sub

        Public ReadOnly Property Key As String

    End Class

End Namespace

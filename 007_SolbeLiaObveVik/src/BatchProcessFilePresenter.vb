Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A step of a batch process that handles one file.
    ''' </summary>
    Public Class BatchProcessFilePresenter
        Inherits BatchProcessStepPresenter

        Public Sub New(parent As BatchProcessPresenter, [step] As BatchProcessStep)
            MyBase.New(parent, [step])
        End Sub

    End Class

End Namespace

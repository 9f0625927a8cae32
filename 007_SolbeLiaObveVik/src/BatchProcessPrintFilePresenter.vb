Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A step of a batch process that prints one file.
    ''' </summary>
    Public Class BatchProcessPrintFilePresenter
        Inherits BatchProcessFilePresenter

        Public Sub New(parent As BatchProcessPresenter, [step] As BatchProcessStep)
            MyBase.New(parent, [step])
        End Sub

    End Class

End Namespace

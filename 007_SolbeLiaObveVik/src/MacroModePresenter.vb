Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The screen of a mode that runs a macro.
    ''' </summary>
    Public Class MacroModePresenter
        Inherits ModePresenterBase

        Public Sub New(mode As SolbeLia.Library.Application.Mode)
            MyBase.New(mode)
        End Sub

    End Class

End Namespace

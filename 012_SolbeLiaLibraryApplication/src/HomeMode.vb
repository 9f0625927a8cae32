Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.Library.Application

    ''' <summary>
    ''' The mode the application starts in; it lists the other available modes.
    ''' </summary>
    <ModeAttribute>
    Public Class HomeMode
        Inherits Mode

        Public Sub New(application As IApplication)
            MyBase.New(application)
            Me.Presenter = New HomeModePresenter(Me)
        End Sub

    End Class

End Namespace

' Presenter whose start step only runs the base start; with no Await inside, it runs to completion
' before returning.
Imports System.Reactive.Concurrency
Imports System.Reactive.Linq
Imports System.Windows.Threading
Imports SolbeLia.Library
Namespace SolbeLia.ObveVik
    Public Class NotificationsPresenter
        Inherits PresenterBase

        Protected Overrides Async Sub OnStart()
            MyBase.OnStart()
        End Sub

    End Class

End Namespace

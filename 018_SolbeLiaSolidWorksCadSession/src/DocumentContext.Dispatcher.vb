Imports System.Windows.Threading

Namespace SolbeLia.SolidWorks.CadSession

  Partial Public Class DocumentContext

    ''' <summary>
    ''' The dispatcher of the thread that made this context, the thread SolidWorks is called on.
    ''' </summary>
    Public ReadOnly Property Dispatcher As Dispatcher = Dispatcher.CurrentDispatcher

  End Class

End Namespace

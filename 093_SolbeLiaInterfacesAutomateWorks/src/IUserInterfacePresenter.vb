' Contract for a named user interface presenter. It exposes its type, a WPF UIElement as content
' and an Initialize and Terminate lifecycle.
Imports SolbeLia.Interfaces.Application
Imports System.Windows
Imports System.ComponentModel

Public Interface IUserInterfacePresenter
    Inherits Application.ICompositePresenter

    ReadOnly Property Name As String
    ReadOnly Property UserInterfaceType As System.Type
    ReadOnly Property Content As UIElement
    ReadOnly Property IsInitialized() As Boolean
    Sub Initialize()
    Sub Terminate()

End Interface

Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library
Imports System.Windows

''' <summary>
''' Copy the plain clipboard to the Windows clipboard as text
''' </summary>
''' <remarks></remarks>
Public Class CopyToClipboardCommandPresenter
    Inherits CommandPresenterBase

    Private _diagp As DiagnosticsViewPresenter

    Public Sub New()

    End Sub

    ''' <summary>
    ''' This constructor is Friend, so only code in this assembly can attach the presenter that
    ''' supplies the text.
    ''' </summary>
    Friend Sub New(presenter As DiagnosticsViewPresenter)

        _diagp = presenter

    End Sub

    Protected Overrides Function VerifyCanExecute(parameter As Object) As Boolean

        Return True

    End Function

    Protected Overrides Sub DoExecute(parameter As Object)

        ' Only the entries that pass the current filters are copied, one line per entry.
        Clipboard.SetText(_diagp.GetClipboard())
    End Sub

End Class

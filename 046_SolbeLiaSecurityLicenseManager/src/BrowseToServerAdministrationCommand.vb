Imports System
Imports System.Diagnostics

''' <summary>
''' Command to open the license server administration
''' </summary>
''' <remarks></remarks>
Public Class BrowseToServerAdministrationCommand
    Inherits ServicePresenterCommand

    ''' <summary>
    ''' Creates a new instance of a BrowseToServerAdministrationCommand object
    ''' </summary>
    ''' <param name="parent">Parent model object to assign to this command</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal parent As ServicePresenter)

        MyBase.New(parent, "License Server Administration", "Open License Server Administration")

        ' The command starts disabled and does nothing until CanExecute is set to True.
        MyBase.CanExecute = False

    End Sub

    ''' <summary>
    ''' Navigate to the License server administration
    ''' </summary>
    ''' <param name="parameter">Not used</param>
    ''' <remarks></remarks>
    Protected Overrides Sub DoExecute(ByVal parameter As Object)


        ' On .NET Framework, Process.Start with a URL opens it through the shell in the
        ' default browser. This is the local licence server's administration page.
        Process.Start("http://localhost:5054")


    End Sub

End Class

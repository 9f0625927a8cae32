Imports SolbeLia.Interfaces.Application

''' <summary>
''' Creates the WPF user interfaces that show a view: a window or a dialog. A host derives from it
''' and overrides DoCreateUserInterface for the kinds it adds (task pane, model view).
''' </summary>
Public Class UserInterfaceFactory
    Implements IUserInterfaceFactory

    Public Function CreateUserInterface(userInterfaceType As UserInterfaceType) As IUserInterface Implements IUserInterfaceFactory.CreateUserInterface
        Return DoCreateUserInterface(userInterfaceType, Nothing)
    End Function

    Public Function CreateUserInterface(userInterfaceType As UserInterfaceType, parameters As Object()) As IUserInterface Implements IUserInterfaceFactory.CreateUserInterface
        Return DoCreateUserInterface(userInterfaceType, parameters)
    End Function

    Protected Overridable Function DoCreateUserInterface(userInterfaceType As UserInterfaceType, parameters As Object()) As IUserInterface
        Select Case userInterfaceType
            Case Global.SolbeLia.Interfaces.Application.UserInterfaceType.Window
                Return New WindowUserInterface()
            Case Global.SolbeLia.Interfaces.Application.UserInterfaceType.Dialog
                Return New DialogUserInterface()
            Case Else
                Throw New NotSupportedException(String.Format(Globalization.CultureInfo.InvariantCulture, "User interface type {0} is not supported.", userInterfaceType))
        End Select
    End Function

    ''' <summary>
    ''' The factory holds nothing; the user interfaces it created belong to their callers.
    ''' </summary>
    Public Overridable Sub Dispose() Implements IDisposable.Dispose
    End Sub

End Class

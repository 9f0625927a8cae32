Imports System

''' <summary>
''' Parameters are passed through to set up the view. The overload without them creates the
''' plain interface for the given type. The factory itself is IDisposable.
''' </summary>
Public Interface IUserInterfaceFactory
    Inherits IDisposable


    ''' <summary>
    ''' Creates a user interface.
    ''' </summary>
    ''' <param name="userInterfaceType"></param>
    ''' <returns></returns>
    Function CreateUserInterface(userInterfaceType As UserInterfaceType) As IUserInterface

    ''' <summary>
    ''' Creates a user interface.
    ''' </summary>
    ''' <param name="userInterfaceType"></param>
    ''' <param name="parameters">
    ''' Additional parameters to set the view.
    ''' </param>
    ''' <returns></returns>
    Function CreateUserInterface(userInterfaceType As UserInterfaceType, ByVal parameters As Object()) As IUserInterface

End Interface

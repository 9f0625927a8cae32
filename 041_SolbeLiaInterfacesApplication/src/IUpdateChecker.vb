Imports System

''' <summary>
''' AvailableVersionChanged signals a new AvailableVersion. Comparing it with CurrentVersion
''' shows whether a newer version exists. IsRunning reports whether the checker is active
''' between StartUp and ShutDown.
''' </summary>
Public Interface IUpdateChecker

    ''' <summary>
    ''' Starts up the checker.
    ''' </summary>
    Sub StartUp()

    ''' <summary>
    ''' Shuts down the update checker.
    ''' </summary>
    Sub ShutDown()

    ''' <summary>
    ''' Gets a value to determine if the checker is running.
    ''' </summary>
    ReadOnly Property IsRunning As Boolean

    ''' <summary>
    ''' Gets or sets the current product version.
    ''' </summary>
    Property CurrentVersion As Version

    ''' <summary>
    ''' Gets the latest version of the application.
    ''' </summary>
    ''' <value>
    ''' The latest version.
    ''' </value>
    ReadOnly Property AvailableVersion As Version

    ''' <summary>
    ''' Event raised when the current version available is available.
    ''' </summary>
    Event AvailableVersionChanged As EventHandler

End Interface

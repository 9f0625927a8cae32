''' <summary>
''' Defines interface of objects used as source of commands to execute.
''' </summary>
Public MustInherit Class CommandSource
    Implements IDisposable

    ''' <summary>
    ''' Tests if the command source can be opened successfully
    ''' </summary>
    ''' <remarks>
    ''' Implementations of this method must throw an ApplicationIntegrationException if validation fails.
    ''' </remarks>
    Public MustOverride Sub Open()

    ''' <summary>
    ''' Applies settings from an updated job information object
    ''' </summary>
    ''' <param name="info"></param>
    Public MustOverride Sub UpdateSource(info As Command)

    Public MustOverride ReadOnly Property RootDirectoryName As String

    ''' <summary>
    ''' Validate and Prepare have no default body, so every concrete source must implement both,
    ''' along with Open and UpdateSource.
    ''' </summary>
    Public MustOverride Sub Validate()

    Public MustOverride Sub Prepare()

#Region " IDisposable Support "

    ''' <summary>
    ''' Set on the first Dispose call and never cleared, so later calls skip the cleanup branch.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls


    ' IDisposable


    ''' <summary>
    ''' This code added by Visual Basic to correctly implement the disposable pattern.
    ''' </summary>
    ''' <param name="disposing"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            ' Managed cleanup goes here. This branch runs only when disposing is True, which
            ' Dispose() passes. Derived overrides should call this base method so the flag
            ' gets set.
            If disposing Then
            End If

        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    ''' <summary>
    ''' Release any resource occupied by this object
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' Tells the runtime not to run a finalizer for this object, since cleanup has already
        ' been done.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class

' Runs license activation against a License built from the given context. Activate obtains a file
' id, polls the file status at the configured interval until the success code appears or the
' timeout passes, and then downloads the content and writes the license file. Release deactivates
' the license. Failures from each step are raised as LicenseActivationFailedException or
' ActivationException. Settings supplies the interval, timeout, success code and optional delays.
' State raises change notifications for itself and for IsBusy.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.Library.Application
    Public Class ActivationController
        Implements INotifyPropertyChanged, IDisposable

        Private ReadOnly _settings As ActivationControllerSettings

        Private _state As ActivationState

        Private _license As License

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Both arguments are required. The controller creates the License from the context, owns
        ''' it, and disposes it in Dispose.
        ''' </summary>
        Public Sub New(ByVal settings As ActivationControllerSettings, context As ActivationContext)
            If settings Is Nothing Then Throw New ArgumentNullException(NameOf(settings))
            If context Is Nothing Then Throw New ArgumentNullException(NameOf(context))
            _settings = settings
            _license = New License(context)
        End Sub

#Region "Methods"

        Protected Sub OnPropertyChanged(<CallerMemberName> Optional propertyName As String = "")
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        ''' <summary>
        ''' Sleeps for Settings.ExecutionDelay between steps only when Settings.DelayExecution is
        ''' set; otherwise it returns at once.
        ''' </summary>
        Private Sub DebugDelay()
            If Settings.DelayExecution Then
                Thread.Sleep(Settings.ExecutionDelay)
            End If
        End Sub

        ''' <summary>
        ''' Returns True once more than Settings.Timeout milliseconds have passed since time,
        ''' measured with the local clock.
        ''' </summary>
        Private Function IsTimeout(time As DateTime) As Boolean
            Return (DateTime.Now - time).TotalMilliseconds > Settings.Timeout
        End Function

        Public Sub Activate()
            Dim fileId As String
            ' Exceptions of the expected activation type propagate unchanged. Any other exception
            ' is wrapped in LicenseActivationFailedException with code -1, its type name and
            ' message, and the original as the inner exception.
            Try
                fileId = _license.Activate()
            Catch ex As LicenseActivationFailedException
                Throw ex
            Catch ex As Exception
                Dim msg = New System.Text.StringBuilder
                msg.AppendFormat("Unknwon exception when activating license: {0}", ex.GetType.Name)
                msg.AppendLine()
                msg.Append(ex.Message)
                Throw New LicenseActivationFailedException(-1, msg.ToString, Nothing, ex)
            End Try
            ' The timeout window starts after activation returns the file id, so time spent
            ' activating does not count against it.
            Dim time As DateTime = DateTime.Now
            Dim i As Integer = 0
            Dim status As Integer
            ' The loop sleeps for the query interval before each status query and always runs at
            ' least once. Example: with an interval of 1000 and a timeout of 5000, about five
            ' queries run before the timeout ends the loop if success never comes.
            Do
                i += 1
                Thread.Sleep(Settings.LicenseStatusQueryInterval)
                Try
                    status = _license.GetFileStatus(fileId)
                Catch ex As LicenseFileStatusFailedException
                    Throw ex
                Catch ex As Exception
                    Dim msg = New System.Text.StringBuilder
                    msg.AppendFormat("Unknwon exception when querying license file status: {0}", ex.GetType.Name)
                    msg.AppendLine()
                    msg.Append(ex.Message)
                    Throw New LicenseActivationFailedException(-1, msg.ToString, Nothing, ex)
                End Try
                DebugDelay()
            Loop While status <> Settings.LicenseStatusSuccessCode AndAlso Not IsTimeout(time)
            ' The success code leads to download and then file creation, and a failure in either
            ' is wrapped in ActivationException. Any other last code means the timeout ended the
            ' loop, and it raises ActivationException carrying that code.
            If status = Settings.LicenseStatusSuccessCode Then
                Dim content As String
                Try
                    DebugDelay()
                    content = _license.GetFileContent(fileId)
                Catch ex As Exception
                    Throw New ActivationException("Failed to download license file: " & ex.Message, ex)
                End Try
                Try
                    DebugDelay()
                    _license.CreateLicenseFile(content)
                Catch ex As Exception
                    Throw New ActivationException("Failed to create license file: " & ex.Message, ex)
                End Try
            Else
                Throw New ActivationException(String.Format("Failed to get license file status. Last code: {0}.", status))
            End If
        End Sub

        ''' <summary>
        ''' Deactivates the license. Unexpected exceptions are wrapped the same way as in Activate,
        ''' with code -1.
        ''' </summary>
        Public Sub Release()
            Try
                _license.Deactivate()
            Catch ex As LicenseActivationFailedException
                Throw ex
            Catch ex As Exception
                Dim msg = New System.Text.StringBuilder
                msg.AppendFormat("Unknwon exception when activating license: {0}", ex.GetType.Name)
                msg.AppendLine()
                msg.Append(ex.Message)
                Throw New LicenseActivationFailedException(-1, msg.ToString, Nothing, ex)
            End Try
        End Sub

#End Region

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant calls

        ''' <summary>
        ''' disposedValue makes repeated calls do nothing. Only the owned License is released, and
        ''' the field is cleared afterwards.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    If _license IsNot Nothing Then
                        _license.Dispose()
                        _license = Nothing
                    End If
                End If
                Me.disposedValue = True
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

#Region "Properties"

        Public ReadOnly Property Settings As ActivationControllerSettings
            Get
                Return _settings
            End Get
        End Property

        Public ReadOnly Property IsLicenseValid As Boolean
            Get
                Return License.IsValid
            End Get
        End Property

        ''' <summary>
        ''' Raises PropertyChanged for both State and IsBusy, because IsBusy is derived from State.
        ''' Setting the same value again raises nothing.
        ''' </summary>
        Public Property State As ActivationState
            Get
                Return _state
            End Get
            Set(value As ActivationState)
                If _state <> value Then
                    _state = value
                    OnPropertyChanged(NameOf(State))
                    OnPropertyChanged(NameOf(IsBusy))
                End If
            End Set
        End Property

        Public ReadOnly Property License As License
            Get
                Return _license
            End Get
        End Property

        Public ReadOnly Property IsBusy As Boolean
            Get
                Return State = ActivationState.Busy
            End Get
        End Property

        Public Property DelayExecution As Boolean

#End Region

    End Class
End Namespace

' Static wrapper around one shared UsageRecorder, where BeginSession and EndSession bracket a
' session. The nested ActivateLicenseMode class records events for the license screen. Creating an
' ActivateLicenseMode instance enters a recorder state that lasts until Dispose, so an instance
' fits a Using block. Each of its shared methods records one fixed event identifier, with or
' without a message.
Imports SolbeLia.Library.Application

Namespace SolbeLia.ObveVik.UsageProxy
Public Class Library

    ''' <summary>
    ''' Created once when the type is first used and shared by every member, including the nested
    ''' class.
    ''' </summary>
    Private Shared _usageRecorder As New SolbeLia.Library.UsageRecorder
    Public Shared ReadOnly Property UsageRecorder As SolbeLia.Library.UsageRecorder
        Get
            Return _usageRecorder
        End Get
    End Property

    Public Shared Sub BeginSession()
        ' The session identifier is fixed; the four remaining arguments are passed as Nothing.
        _usageRecorder.BeginSession("8d09bfbe-deea-4c0c-b8bd-82508a6bdc51", Nothing, Nothing, Nothing, Nothing)
    End Sub

    Public Shared Sub EndSession()
        _usageRecorder.EndSession()
    End Sub

    ''' <summary>
    ''' Each instance holds one entered state, and disposing it leaves that state.
    ''' </summary>
    Public Class ActivateLicenseMode
        Implements IDisposable
        Private _state As IDisposable


        Public Sub New()
            ' Both constructors enter the same state identifier and differ only in the attached
            ' message, which is Nothing here.
            _state = _usageRecorder.EnterState("cf54d8cc-13bb-4c7d-9868-87090b4d6aef", Nothing)
        End Sub

        Public Sub New(ByVal message As String)
            _state = _usageRecorder.EnterState("cf54d8cc-13bb-4c7d-9868-87090b4d6aef", message)
        End Sub

        ''' <summary>
        ''' Private, so Dispose can be reached only through IDisposable, for example at the end of a
        ''' Using block.
        ''' </summary>
        Private Sub Dispose() Implements IDisposable.Dispose
            _state.Dispose()
        End Sub

#Region "Activation Manager"

        ''' <summary>
        ''' Each overload pair below shares one identifier, and the message overload attaches its
        ''' text to the same event.
        ''' </summary>
        Public Shared Sub Activate()
            _usageRecorder.RecordEvent("ff303d10-7b00-41d8-be50-a01054a7372d")
        End Sub

        Public Shared Sub Activate(ByVal message As String)
            _usageRecorder.RecordEvent("ff303d10-7b00-41d8-be50-a01054a7372d", message)
        End Sub

        Public Shared Sub Terminate()
            _usageRecorder.RecordEvent("cbdfd0bb-8155-466b-9c92-e74ede16b506")
        End Sub

        Public Shared Sub Terminate(ByVal message As String)
            _usageRecorder.RecordEvent("cbdfd0bb-8155-466b-9c92-e74ede16b506", message)
        End Sub

        Public Shared Sub ActivateUsingInternetConnection()
            _usageRecorder.RecordEvent("8adbe40a-2e27-42b8-a92c-1ddff83c21aa")
        End Sub

        Public Shared Sub ActivateUsingInternetConnection(ByVal message As String)
            _usageRecorder.RecordEvent("8adbe40a-2e27-42b8-a92c-1ddff83c21aa", message)
        End Sub

        Public Shared Sub ActivateWithoutInternetConnection()
            _usageRecorder.RecordEvent("069eb047-cf62-4271-a56c-0460ffbbfb61")
        End Sub

        Public Shared Sub ActivateWithoutInternetConnection(ByVal message As String)
            _usageRecorder.RecordEvent("069eb047-cf62-4271-a56c-0460ffbbfb61", message)
        End Sub

        Public Shared Sub ConnectToNetworkLicenseManager()
            _usageRecorder.RecordEvent("8c55b705-0ded-408a-bed4-b33fedbb6cc0")
        End Sub

        Public Shared Sub ConnectToNetworkLicenseManager(ByVal message As String)
            _usageRecorder.RecordEvent("8c55b705-0ded-408a-bed4-b33fedbb6cc0", message)
        End Sub

        Public Shared Sub ActivateLicense()
            _usageRecorder.RecordEvent("493e41c0-f640-45f9-9aa4-dd96c2f227e8")
        End Sub

        Public Shared Sub ActivateLicense(ByVal message As String)
            _usageRecorder.RecordEvent("493e41c0-f640-45f9-9aa4-dd96c2f227e8", message)
        End Sub

        Public Shared Sub ReleaseLicense()
            _usageRecorder.RecordEvent("3ad74edd-a10f-4025-a9c3-2a7026838651")
        End Sub

        Public Shared Sub ReleaseLicense(ByVal message As String)
            _usageRecorder.RecordEvent("3ad74edd-a10f-4025-a9c3-2a7026838651", message)
        End Sub

        Public Shared Sub BorrowLicense()
            _usageRecorder.RecordEvent("a6822246-58c4-483d-8d32-3cea46c6ca9e")
        End Sub

        Public Shared Sub BorrowLicense(ByVal message As String)
            _usageRecorder.RecordEvent("a6822246-58c4-483d-8d32-3cea46c6ca9e", message)
        End Sub

        Public Shared Sub ReturnLicense()
            _usageRecorder.RecordEvent("a9623c89-2577-4dcf-99c4-6171fe618b46")
        End Sub

        Public Shared Sub ReturnLicense(ByVal message As String)
            _usageRecorder.RecordEvent("a9623c89-2577-4dcf-99c4-6171fe618b46", message)
        End Sub

        Public Shared Sub OpenLicenseDirectory()
            _usageRecorder.RecordEvent("02092edc-5537-44f1-9635-d7e036c95032")
        End Sub

        Public Shared Sub OpenLicenseDirectory(ByVal message As String)
            _usageRecorder.RecordEvent("02092edc-5537-44f1-9635-d7e036c95032", message)
        End Sub

        ''' <summary>
        ''' Only the parameterless form differs from the call made when browsing, which goes through
        ''' a different proxy class.
        ''' </summary>
        Public Shared Sub ChangeLicenseFileDirectory()
            _usageRecorder.RecordEvent("7d38a4b1-7e23-40f0-8fa6-a3148502423b")
        End Sub

        Public Shared Sub ChangeLicenseFileDirectory(ByVal message As String)
            _usageRecorder.RecordEvent("7d38a4b1-7e23-40f0-8fa6-a3148502423b", message)
        End Sub

        Public Shared Sub CopyToClipboard()
            _usageRecorder.RecordEvent("1b7c8e6d-c30d-46d0-9272-cdc7a0908e4b")
        End Sub

        Public Shared Sub CopyToClipboard(ByVal message As String)
            _usageRecorder.RecordEvent("1b7c8e6d-c30d-46d0-9272-cdc7a0908e4b", message)
        End Sub

#End Region

    End Class

End Class
End Namespace

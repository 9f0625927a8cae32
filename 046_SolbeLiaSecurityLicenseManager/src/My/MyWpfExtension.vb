' Supplies the My.Application, My.Computer, My.User, My.Log and My.Windows shortcuts for this WPF
' project, and is compiled only when the project's My type is not "Empty". Computer, User, Log and
' the MyWindows container each come from a ThreadSafeObjectProvider, which creates its object
' lazily and keeps one per thread. MyWindows then builds and caches one default instance per
' window type on first read. Callers can drop that cached instance by assigning Nothing. A
' per-thread set of types under construction stops a window's constructor from reaching itself
' through My.Windows.
#If _MyType <> "Empty" Then

Namespace My
    ''' <summary>
    ''' Module used to define the properties that are available in the My Namespace for WPF specific Project Types/Items
    ''' </summary>
    ''' <remarks></remarks>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Module MyWpfExtension
        ''' <summary>
        ''' One provider per service: each thread reading My.Computer, My.User or My.Log gets its
        ''' own lazily created object rather than a shared one.
        ''' </summary>
        Private s_Computer As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.Computer)
        Private s_User As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.User)
        Private s_Log As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.Log)
        ''' <summary>
        ''' Because the MyWindows container is itself per thread, the default windows cached in it
        ''' are per thread too: a window created on one thread is not returned on another.
        ''' </summary>
        Private s_Windows As New ThreadSafeObjectProvider(Of MyWindows)
        ''' <summary>
        ''' Returns the Application object which provides application specific properties/events
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Application() As SolbeLia.Security.LicenseManager.Application
            Get
                ' Casts the running WPF application to this project's Application class; if
                ' Application.Current is Nothing the result is Nothing, and a different
                ' application type raises InvalidCastException.
                Return CType(Global.System.Windows.Application.Current, SolbeLia.Security.LicenseManager.Application)
            End Get
        End Property
        ''' <summary>
        ''' Returns information about the host computer.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                Return s_Computer.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' Returns information for the current Web user.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.User
            Get
                Return s_User.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' Returns the application log object
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.Log
            Get
                Return s_Log.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' Contains the Windows objects for your application for the My.Windows services.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Windows() As MyWindows
            <Global.System.Diagnostics.DebuggerHidden()> _
            Get
                Return s_Windows.GetInstance()
            End Get
        End Property

        ''' <summary>
        ''' Provides access to Window instances defined in XAML for this project with optional
        ''' support for default instances.
        ''' </summary>
        <Global.System.Runtime.CompilerServices.CompilerGenerated()> _
        <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        Friend NotInheritable Class MyWindows
            ''' <summary>
            ''' Cache fields behind the properties below; they are public, so assigning them
            ''' directly skips the setters' Nothing-only check.
            ''' </summary>
            Public m_AboutDialog As AboutDialog
            Public m_ActivationWindow As ActivationWindow
            Public m_DiagnosticsWindow As DiagnosticsWindow
            Public m_LogWindow As LogWindow
            Public m_Window1 As Window1

            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property AboutDialog() As AboutDialog
                Get
                    ' Reading the property builds the window on first access and stores it back,
                    ' so later reads return the same object until it is reset.
                    m_AboutDialog = Create__Instance__(Of AboutDialog)(m_AboutDialog)
                    Return m_AboutDialog
                End Get
                Set(ByVal value As AboutDialog)
                    ' Assigning the instance already cached, including Nothing when nothing is
                    ' cached, does nothing.
                    If (value Is m_AboutDialog) Then
                        Return
                    End If
                    ' Only Nothing may replace a cached window: assigning a freshly constructed
                    ' AboutDialog throws, while assigning Nothing clears the cache so that the
                    ' next read constructs a new dialog.
                    If (Not value Is Nothing) Then
                        Throw New System.ArgumentException("Property can only be set to Nothing")
                    End If
                    ' Clearing the cache does not close the window; it only drops this container's
                    ' reference to it.
                    Dispose__Instance__(m_AboutDialog)
                End Set
            End Property

            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property ActivationWindow() As ActivationWindow
                Get
                    m_ActivationWindow = Create__Instance__(Of ActivationWindow)(m_ActivationWindow)
                    Return m_ActivationWindow
                End Get
                Set(ByVal value As ActivationWindow)
                    If (value Is m_ActivationWindow) Then
                        Return
                    End If
                    If (Not value Is Nothing) Then
                        Throw New System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_ActivationWindow)
                End Set
            End Property

            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property DiagnosticsWindow() As DiagnosticsWindow
                Get
                    m_DiagnosticsWindow = Create__Instance__(Of DiagnosticsWindow)(m_DiagnosticsWindow)
                    Return m_DiagnosticsWindow
                End Get
                Set(ByVal value As DiagnosticsWindow)
                    If (value Is m_DiagnosticsWindow) Then
                        Return
                    End If
                    If (Not value Is Nothing) Then
                        Throw New System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_DiagnosticsWindow)
                End Set
            End Property

            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property LogWindow() As LogWindow
                Get
                    ' Like the other window properties, the first read constructs a LogWindow and
                    ' later reads reuse it until the property is set to Nothing.
                    m_LogWindow = Create__Instance__(Of LogWindow)(m_LogWindow)
                    Return m_LogWindow
                End Get
                Set(ByVal value As LogWindow)
                    If (value Is m_LogWindow) Then
                        Return
                    End If
                    If (Not value Is Nothing) Then
                        Throw New System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_LogWindow)
                End Set
            End Property

            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property Window1() As Window1
                Get
                    m_Window1 = Create__Instance__(Of Window1)(m_Window1)
                    Return m_Window1
                End Get
                Set(ByVal value As Window1)
                    If (value Is m_Window1) Then
                        Return
                    End If
                    If (Not value Is Nothing) Then
                        Throw New System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_Window1)
                End Set
            End Property

            ''' <summary>
            ''' ThreadStatic, so each thread has its own set of window types currently being
            ''' constructed; it stays Nothing on a thread until that thread's first construction.
            ''' </summary>
            <Global.System.ThreadStatic()> Private Shared s_WindowBeingCreated As Global.System.Collections.Hashtable
            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Shared Function Create__Instance__(Of T As {New, Global.System.Windows.Window})(ByVal instance As T) As T
                If instance Is Nothing Then
                    If s_WindowBeingCreated IsNot Nothing Then
                        ' A key for T already present means T's own constructor is reading its
                        ' My.Windows property while the cached field is still Nothing; without
                        ' this throw the getter would construct T again and recurse without end.
                        If s_WindowBeingCreated.ContainsKey(GetType(T)) Then
                            Throw New InvalidOperationException("The window cannot be accessed via My.Windows from the Window constructor.")
                        End If
                    Else
                        s_WindowBeingCreated = New Global.System.Collections.Hashtable()
                    End If
                    ' Marks T as under construction for the duration of New T(); the Hashtable
                    ' value is unused and only the key matters.
                    s_WindowBeingCreated.Add(GetType(T), Nothing)
                    Try
                        Return New T()
                    Finally
                        ' Runs even when the constructor throws, so a failed construction does not
                        ' leave T marked and block every later attempt with the
                        ' InvalidOperationException.
                        s_WindowBeingCreated.Remove(GetType(T))
                    End Try
                Else
                    ' On a second read of LogWindow, for example, the field is not Nothing, so the
                    ' cached window comes back and no constructor runs.
                    Return instance
                End If
            End Function

            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Sub Dispose__Instance__(Of T As Global.System.Windows.Window)(ByRef instance As T)
                ' ByRef is what lets the setters clear the m_ field they pass in; with ByVal only
                ' the local copy would become Nothing.
                instance = Nothing
            End Sub

            <Global.System.Diagnostics.DebuggerHidden()> _
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Sub New()
            End Sub

            ''' <summary>
            ''' Equals, GetHashCode and ToString only defer to Object and are hidden from editor
            ''' lists, as is the GetType overload below, which reports MyWindows.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHidden()> _
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function Equals(ByVal o As Object) As Boolean
                Return MyBase.Equals(o)
            End Function
            <Global.System.Diagnostics.DebuggerHidden()> _
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function GetHashCode() As Integer
                Return MyBase.GetHashCode
            End Function
            <Global.System.Diagnostics.DebuggerHidden()> _
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Friend Overloads Function [GetType]() As Global.System.Type
                Return GetType(MyWindows)
            End Function
            <Global.System.Diagnostics.DebuggerHidden()> _
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function ToString() As String
                Return MyBase.ToString
            End Function
        End Class

    End Module
End Namespace

#End If

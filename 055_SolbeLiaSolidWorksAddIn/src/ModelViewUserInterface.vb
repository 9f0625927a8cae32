' Shows a WPF view as a control tab in the active SolidWorks document's model view. The
' constructor builds a WinForms UserControl filled by an ElementHost. Initialize hands that
' control's window handle to the document's ModelViewManager under the name in Header. Activate
' switches to that tab and disables its header buttons through Win32 calls, and Close returns to
' the model tab. Terminate deletes the tab, detaches the hosted view's presenter, disposes the
' hosts and raises Terminated. Header must be set before Initialize, and Initialize must run
' before Activate or Close, which use the manager it stores.
Option Strict On
Option Explicit On

Imports System
Imports System.Diagnostics
Imports System.Linq
Imports System.Runtime.InteropServices.Marshal

Imports System.Windows.Forms
Imports System.Runtime.InteropServices

<CLSCompliantAttribute(False)>
Public Class ModelViewUserInterface
    Implements SolbeLia.Interfaces.Application.IUserInterface

#Region "Private Varaiables"

    ''' <summary>
    ''' Cleared in Terminate, so Initialize cannot be called again after teardown.
    ''' </summary>
    Private _solidWorks As Global.SolidWorks.Interop.sldworks.SldWorks

    ''' <summary>
    ''' The user control in the view from the user interface containing an ElementHost.
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly _userControl As UserControl

    ''' <summary>
    ''' The ElementHost used to contain application specific UI.
    ''' </summary>
    ''' <remarks></remarks>
    Private _elementHost As System.Windows.Forms.Integration.ElementHost

    ''' <summary>
    ''' The ElementHsot2 used to contain the wpf control from the view.
    ''' </summary>
    ''' <remarks></remarks>
    Private _elementHostControl As SolbeLia.Forms.Controls.ElementHost2

    ''' <summary>
    ''' Captured from the active document in Initialize. It is Nothing before that and after
    ''' Terminate, which Terminate checks before using it.
    ''' </summary>
    Private _modelViewManager As Global.SolidWorks.Interop.sldworks.ModelViewManager

    ''' <summary>
    ''' The document that contains the UserControl inside a ElementHost.
    ''' </summary>
    ''' <remarks></remarks>
    Private _document As Global.SolidWorks.Interop.sldworks.ModelDoc2


#End Region

#Region "Constructor"

    Public Sub New(solidWorks As Global.SolidWorks.Interop.sldworks.SldWorks)
        _solidWorks = solidWorks
        _userControl = New UserControl()
        ' The ElementHost is docked to fill the UserControl, so the hosted WPF content resizes
        ' with the tab.
        _elementHost = New System.Windows.Forms.Integration.ElementHost()
        _userControl.Controls.Add(_elementHost)
        _elementHost.Dock = DockStyle.Fill
    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property SolidWorks() As Global.SolidWorks.Interop.sldworks.SldWorks
        Get
            Return _solidWorks
        End Get
    End Property

    Friend ReadOnly Property UserControl() As UserControl
        Get
            Return _userControl
        End Get
    End Property

    Public ReadOnly Property ElementHost() As System.Windows.Forms.Integration.ElementHost
        Get
            Return _elementHost
        End Get
    End Property

    Public ReadOnly Property ElementHostControl() As SolbeLia.Forms.Controls.ElementHost2
        Get
            Return _elementHostControl
        End Get
    End Property

    Friend ReadOnly Property ModelViewManager() As Global.SolidWorks.Interop.sldworks.ModelViewManager
        Get
            Return _modelViewManager
        End Get
    End Property

    Private ReadOnly Property Document() As Global.SolidWorks.Interop.sldworks.ModelDoc2
        Get
            Return _document
        End Get
    End Property

#End Region

#Region "Public Methods"

    Private Function IUserInterface_Show(modal As Boolean) As Boolean? Implements SolbeLia.Interfaces.Application.IUserInterface.Show
        Throw New NotImplementedException()
    End Function

    Private Function IUserInterface_Show() As Boolean? Implements SolbeLia.Interfaces.Application.IUserInterface.Show
        Throw New NotImplementedException()
    End Function

    Public Sub Initialize() Implements SolbeLia.Interfaces.Application.IUserInterface.Initialize
        ' Reading Handle forces the UserControl's window to be created, so a valid handle exists
        ' before it is passed to SolidWorks.
        Dim handle As IntPtr = _userControl.Handle

        ' With no document open, ActiveDoc gives Nothing, and Initialize throws before touching
        ' the model view manager.
        _document = CType(_solidWorks.ActiveDoc, Global.SolidWorks.Interop.sldworks.ModelDoc2)
        If _document Is Nothing Then
            Throw New InvalidOperationException("Unable to initialize task pane view: no active document.")
        End If

        _modelViewManager = _document.ModelViewManager
        ' Try to mitigate random crash by making both cases explicit
        If IntPtr.Size = 8 Then
            _modelViewManager.DisplayWindowFromHandlex64(_header, handle.ToInt64(), True)
        Else
            _modelViewManager.DisplayWindowFromHandle(_header, handle.ToInt32(), True)
        End If
    End Sub

    Public Sub Activate() Implements SolbeLia.Interfaces.Application.IUserInterface.Activate
        ' The tab is found by _header, so Header must still hold the name used in Initialize.
        _modelViewManager.ActivateControlTab(_header)
        Me.HideTabControlButtons()
    End Sub

    Public Sub Close() Implements SolbeLia.Interfaces.Application.IUserInterface.Close
        _modelViewManager.ActivateModelTab()
    End Sub

    Public Sub Close(dialogResult As Boolean) Implements SolbeLia.Interfaces.Application.IUserInterface.Close
        Throw New NotImplementedException()
    End Sub

    Public Sub Terminate() Implements SolbeLia.Interfaces.Application.IUserInterface.Terminate
        ' Remove the control tab for the user control.
        Try
            If (_modelViewManager IsNot Nothing) Then
                _modelViewManager.DeleteControlTab(_header)
                _modelViewManager.ActivateModelTab()
            End If
        Catch ex As InvalidOperationException
            Trace.TraceError("Failed to delete control tab: the ModelDoc is already closed.", Me.GetType().Name)
        Catch ex As COMException
            Trace.TraceError("Failed to delete control tab: the ModelDoc is already closed.", Me.GetType().Name)
        Catch ex As AccessViolationException
            Trace.TraceError("Failed to delete control tab: the ModelDoc is already closed.", Me.GetType().Name)
        End Try
        _modelViewManager = Nothing
        _document = Nothing
        ' The presenter is cleared while the view is still reachable. View reads from
        ' _elementHost, so after the host is disposed it returns Nothing.
        Dim vw As SolbeLia.Interfaces.Application.IView = View
        If (vw IsNot Nothing) Then
            vw.Presenter = Nothing
        End If
        ' Setting View to Nothing sets the ElementHost's Child to Nothing before the host is
        ' disposed.
        View = Nothing
        If (_elementHost IsNot Nothing) Then
            _elementHost.Dispose()
            _elementHost = Nothing
        End If

        If (_elementHostControl IsNot Nothing) Then
            _elementHostControl.Dispose()
            _elementHostControl = Nothing
        End If

        ' Terminated is raised only after every reference has been released, so handlers see a
        ' fully torn-down object.
        _solidWorks = Nothing
        OnTerminated(EventArgs.Empty)
    End Sub

    Public Event Terminated(obj As Object, e As System.EventArgs) Implements SolbeLia.Interfaces.Application.IUserInterface.Terminated

    Protected Overridable Sub OnTerminated(e As EventArgs)
        RaiseEvent Terminated(Me, e)
    End Sub

    Public Event PropertyChanged(obj As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements SolbeLia.Interfaces.Application.IUserInterface.PropertyChanged

    Public Event Activated(obj As Object, e As EventArgs) Implements SolbeLia.Interfaces.Application.IUserInterface.Activated

    Public Event Deactivated(obj As Object, e As EventArgs) Implements SolbeLia.Interfaces.Application.IUserInterface.Deactivated

    ''' <summary>
    ''' Raises the PropertyChanged event.
    ''' </summary>
    ''' <param name="e">The PropertyChangedEventArgs.</param>
    ''' <remarks></remarks>
    Protected Overridable Sub OnPropertyChanged(e As System.ComponentModel.PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, e)
    End Sub

    Public Property ApplicationName As String Implements SolbeLia.Interfaces.Application.IUserInterface.ApplicationName
        Get
            Return String.Empty
        End Get
        Set(value As String)
        End Set
    End Property

    Public ReadOnly Property CanBeClosed As Boolean Implements SolbeLia.Interfaces.Application.IUserInterface.CanBeClosed
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Stored only, for the interface contract. Nothing in this class reads it.
    ''' </summary>
    Private _documentName As String
    ''' <summary>
    ''' Gets or sets the associated document's name.
    ''' </summary>
    ''' <value>The name of the document.</value>
    ''' <remarks></remarks>
    Public Property DocumentName As String Implements SolbeLia.Interfaces.Application.IUserInterface.DocumentName
        Get
            Return _documentName
        End Get
        Set(value As String)
            _documentName = value
        End Set
    End Property

    ''' <summary>
    ''' Serves as both the tab's title and its key in DisplayWindowFromHandle, ActivateControlTab
    ''' and DeleteControlTab. Changing it after Initialize makes later calls name a different tab.
    ''' </summary>
    Private _header As String

    ''' <summary>
    ''' Gets a value that represents the user interface's name.
    ''' </summary>
    ''' <value>The name.</value>
    ''' <remarks></remarks>
    Public Property Header As String Implements SolbeLia.Interfaces.Application.IUserInterface.Header
        Get
            Return _header
        End Get
        Set(value As String)
            _header = value
        End Set
    End Property


    Private _iconResourceKey As String
    ''' <summary>
    ''' Gets or sets the icon to accompany the UI's header.
    ''' </summary>
    ''' <value>The resource key.</value>
    ''' <remarks></remarks>
    Public Property IconResourceKey As String Implements SolbeLia.Interfaces.Application.IUserInterface.IconResourceKey
        Get
            Return _iconResourceKey
        End Get
        Set(value As String)
            _iconResourceKey = value
        End Set
    End Property


    Public Property ToolTip As String Implements SolbeLia.Interfaces.Application.IUserInterface.ToolTip
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property

    Public Property Top As Double Implements SolbeLia.Interfaces.Application.IUserInterface.Top
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Double)
            Throw New NotImplementedException()
        End Set
    End Property


    Public Property Height As Double Implements SolbeLia.Interfaces.Application.IUserInterface.Height
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Double)
            Throw New NotImplementedException()
        End Set
    End Property


    Public Property Left As Double Implements SolbeLia.Interfaces.Application.IUserInterface.Left
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Double)
            Throw New NotImplementedException()
        End Set
    End Property


    Public Property Width As Double Implements SolbeLia.Interfaces.Application.IUserInterface.Width
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Double)
            Throw New NotImplementedException()
        End Set
    End Property


    Public Property View As SolbeLia.Interfaces.Application.IView Implements SolbeLia.Interfaces.Application.IUserInterface.View
        Get
            ' After Terminate the host is gone, so the getter returns Nothing. It also returns
            ' Nothing when the hosted child does not implement IView.
            If (Me._elementHost Is Nothing) Then
                Return Nothing
            End If

            Return TryCast(Me._elementHost.Child, SolbeLia.Interfaces.Application.IView)
        End Get
        Set(value As SolbeLia.Interfaces.Application.IView)

            ' Once the host is disposed in Terminate, setting a view is silently ignored.
            If (Me._elementHost Is Nothing) Then
                Return
            End If

            ' A value that is not a WPF UIElement becomes Nothing here, which clears whatever the
            ' host was showing.
            Me._elementHost.Child = TryCast(value, System.Windows.UIElement)
        End Set
    End Property

    ''' <summary>
    ''' Not used.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Visible As Boolean Implements SolbeLia.Interfaces.Application.IUserInterface.Visible
        Get
            Return True
        End Get
        Set(value As Boolean)

        End Set
    End Property

    Public Sub Hide() Implements SolbeLia.Interfaces.Application.IUserInterface.Hide
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Provides access to the current window state, when applicable
    ''' </summary>
    ''' <value>The state of the control.</value>
    ''' <remarks></remarks>
    Public Property State As System.Windows.WindowState Implements SolbeLia.Interfaces.Application.IUserInterface.State
        Get
            ' This class always reports Normal, whatever has happened to the tab.
            Return System.Windows.WindowState.Normal
        End Get
        Set(value As System.Windows.WindowState)
            Throw New NotImplementedException()
        End Set
    End Property


    Public Property TopMost As Boolean Implements SolbeLia.Interfaces.Application.IUserInterface.TopMost
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property

#End Region

#Region "Methods"

    Private Sub HideTabControlButtons()
        ' Hide the X (close) and V (check) buttons in the control tab header.
        Dim handle As IntPtr = GetWindow(Me._userControl.Handle, 2)
        ' Position 0,0 with size 0 by 0 and no flags moves and shrinks that window to nothing. A
        ' zero hWndInsertAfter places it at the top of the Z order.
        SetWindowPos(handle, IntPtr.Zero, 0, 0, 0, 0, 0)
        ' Disable the buttons.
        DisableChildWindows(handle, 3)
    End Sub

    Private Sub DisableChildWindows(parent As IntPtr, Optional maxChildren As Integer = Integer.MaxValue)
        ' Null class and title match any child, so this returns the first child window of the
        ' parent.
        Dim hWnd As IntPtr = FindWindowEx(parent, IntPtr.Zero, Nothing, Nothing)
        Dim i As Integer = 0

        ' The walk stops at the first zero handle or after maxChildren windows. Each FindWindowEx
        ' call continues from the previous child, so windows are visited in order.
        Do While hWnd.ToInt32() <> 0 And i < maxChildren
            EnableWindow(hWnd, False)
            hWnd = FindWindowEx(parent, hWnd, Nothing, Nothing)
            i += 1
        Loop
    End Sub

#Region "Event Handling Methods"

    ''' <summary>
    ''' Tears everything down through Terminate when the document is destroyed, and returns 0.
    ''' </summary>
    Private Function OnDocumentDestroyNotify(why As Integer) As Integer
        Terminate()
        Return 0
    End Function

#End Region

#End Region

#Region "Interop"

    ''' <summary>
    ''' Has the same value as the literal 2 passed to GetWindow in HideTabControlButtons.
    ''' </summary>
    Private Const GW_HWNDNEXT As Integer = 2
    <DllImport("user32.dll", EntryPoint:="GetWindow", ExactSpelling:=True, CharSet:=CharSet.Auto)>
    Public Shared Function GetWindow(hWnd As IntPtr, wCmd As Integer) As IntPtr
    End Function

    <DllImport("user32.dll", EntryPoint:="FindWindowEx", SetLastError:=True, CharSet:=CharSet.Auto)>
    Private Shared Function FindWindowEx(parentHandle As IntPtr, childAfter As IntPtr, lclassName As String, windowTitle As String) As IntPtr
    End Function

    <DllImport("user32.dll", EntryPoint:="EnableWindow", SetLastError:=True, CharSet:=CharSet.Auto)>
    Private Shared Function EnableWindow(hWnd As IntPtr, bEnable As Boolean) As Boolean
    End Function

    <DllImport("user32.dll", SetLastError:=True, CharSet:=CharSet.Auto)>
    Private Shared Function ShowWindow(hWnd As IntPtr, nCmdShow As Integer) As Boolean
    End Function

    ''' <summary>
    ''' Called in HideTabControlButtons with all flags zero, so the window is both moved and
    ''' resized.
    ''' </summary>
    <DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function SetWindowPos(hWnd As IntPtr, hWndInsertAfter As IntPtr, X As Integer, Y As Integer, cx As Integer, cy As Integer, uFlags As UInteger) As Boolean
    End Function


#End Region

End Class

' Wraps a native window handle and reads the window's text and class name once, when the object is
' built. The constructors that enumerate pass each found handle through WindowEnum to
' OnWindowEnum, which creates a child Window and adds it to the Children list. A full-structure
' request makes each child enumerate its own children, so the whole tree is built during
' construction. Text can be pushed back with WM_SETTEXT or by pasting through the clipboard, and
' the lookup methods compare cached text and class names without regard to case.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

' ReSharper disable UnusedMember.Global
' ReSharper disable UnusedMember.Local

Public Class Window
    ''' <summary>
    ''' Class-name buffer size in characters, used by ObtainWindowInformation.
    ''' </summary>
    Private Const defaultTextLength As Integer = 260

    ''' <summary>
    ''' Matches the native enumeration callback; a nonzero return lets enumeration continue and zero
    ''' stops it.
    ''' </summary>
    Private Delegate Function EnumWindowsProc(ByVal hWnd As IntPtr, ByVal lParam As IntPtr) As Integer

    <DllImport("user32.dll", SetLastError:=True, CharSet:=CharSet.Auto)>
    Private Shared Function EnumWindows(ByVal lpEnumFunc As EnumWindowsProc, ByVal lparam As IntPtr) As Integer
    End Function

    <DllImport("user32.dll", SetLastError:=True, CharSet:=CharSet.Auto)>
    Private Shared Function EnumChildWindows(ByVal hWndParent As IntPtr, ByVal lpEnumFunc As EnumWindowsProc, ByVal lparam As IntPtr) As Integer
    End Function

    <DllImport("user32.dll", SetLastError:=True, CharSet:=CharSet.Auto)>
    Private Shared Function GetClassName(ByVal hWnd As IntPtr, ByVal lpClassName As String, ByVal nMaxCount As Integer) As Integer
    End Function

    <DllImport("user32.dll", SetLastError:=True, CharSet:=CharSet.Auto)>
    Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    End Function

    <DllImport("user32.dll", SetLastError:=True, CharSet:=CharSet.Auto)>
    Private Shared Function SetFocus(ByVal hWnd As IntPtr) As IntPtr
    End Function

    <DllImport("user32.dll", SetLastError:=True, CharSet:=CharSet.Auto)>
    Private Shared Function IsWindow(ByVal hWnd As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Stays zero for the top-level constructor, so ObtainWindowInformation returns at once and
    ''' ClassName and Text stay empty.
    ''' </summary>
    Private ReadOnly _handle As IntPtr = IntPtr.Zero
    Private _className As String = String.Empty
    Private _text As String = String.Empty

    ''' <summary>
    ''' Filled only by enumeration callbacks during construction and never refreshed afterward.
    ''' </summary>
    Private ReadOnly _children As New List(Of Window)

    Private Enum WindowsMessage
        WM_SETTEXT = &HC
        WM_GETTEXT = &HD
        WM_GETTEXTLENGTH = &HE
        WM_CUT = &H300
        WM_COPY = &H301
        WM_PASTE = &H302
        EM_SETSEL = &HB1
    End Enum

    Public Sub New(ByVal handle As IntPtr)
        _handle = handle
        ObtainWindowInformation()
    End Sub

    ''' <summary>
    ''' Enumerates top-level windows. The lParam value reaches OnWindowEnum unchanged, where 1 asks
    ''' each child to enumerate its own children as well.
    ''' </summary>
    Public Sub New(ByVal getFullStructure As Boolean)
        If getFullStructure Then
            EnumWindows(AddressOf WindowEnum, New IntPtr(1))
        Else
            EnumWindows(AddressOf WindowEnum, New IntPtr(0))
        End If
    End Sub

    ''' <summary>
    ''' EnumChildWindows also visits descendants below direct children. With full structure, a
    ''' grandchild can therefore appear both here and under its own parent.
    ''' </summary>
    Public Sub New(ByVal handle As IntPtr, ByVal getFullStructure As Boolean)
        _handle = handle
        ObtainWindowInformation()
        If getFullStructure Then
            EnumChildWindows(_handle, AddressOf WindowEnum, New IntPtr(1))
        Else
            EnumChildWindows(_handle, AddressOf WindowEnum, New IntPtr(0))
        End If
    End Sub

    Public ReadOnly Property Handle() As IntPtr
        Get
            Return _handle
        End Get
    End Property

    Public ReadOnly Property ClassName() As String
        Get
            Return _className
        End Get
    End Property

    Public Property Text() As String
        Get
            Return _text
        End Get
        Set(ByVal value As String)
            ' The cached value changes before the message is sent, and the result of SendMessage
            ' is not checked.
            _text = value
            Trace.TraceInformation("Sending WM_SETTEXT to Window handle: " & Convert.ToString(_handle.ToInt32(), 16), Me.GetType().Name)
            ' Unmanaged copy of the text for the message. The Finally block frees it even if
            ' SendMessage throws.
            Dim textPointer As IntPtr = Marshal.StringToHGlobalAuto(Text)
            Try
                SendMessage(_handle, WindowsMessage.WM_SETTEXT, IntPtr.Zero, textPointer)
            Finally
                Marshal.FreeHGlobal(textPointer)
            End Try
        End Set
    End Property

    Public ReadOnly Property Children() As List(Of Window)
        Get
            Return _children
        End Get
    End Property

    ''' <summary>
    ''' Turns the Boolean from the overridable hook into the integer the native enumerator expects.
    ''' </summary>
    Private Function WindowEnum(ByVal hWnd As IntPtr, ByVal lparam As IntPtr) As Integer
        If OnWindowEnum(hWnd, lparam) Then
            Return 1
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Derived classes can override this to filter handles or stop enumeration by returning False.
    ''' Here every handle is kept.
    ''' </summary>
    Protected Overridable Function OnWindowEnum(ByVal hWnd As IntPtr, ByVal lparam As IntPtr) As Boolean
        If (lparam.ToInt32() = 1) Then
            ' This constructor enumerates recursively, so the subtree is built depth-first before
            ' control returns.
            _children.Add(New Window(hWnd, True))
        Else
            _children.Add(New Window(hWnd))
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns False only for a zero handle; after any other handle the cached fields have been
    ''' filled.
    ''' </summary>
    Private Function ObtainWindowInformation() As Boolean
        If _handle = IntPtr.Zero Then
            Return False
        End If

        Dim dataSize As Integer
        Dim buff As String = New [String](" "c, dataSize)
        ' The length does not include the terminator. For "OK" it is 2, and the buffer below holds
        ' 3 characters.
        dataSize = SendMessage(_handle, WindowsMessage.WM_GETTEXTLENGTH, IntPtr.Zero, IntPtr.Zero).ToInt32()

        _text = New String(" "c, dataSize + 1)
        Dim output As IntPtr = Marshal.StringToBSTR(_text)
        ' wParam gives the buffer size including room for the terminator.
        SendMessage(_handle, WindowsMessage.WM_GETTEXT, New IntPtr(dataSize + 1), output)
        ' Reads the terminator slot too, so the next step drops one character: "OK" plus
        ' terminator becomes "OK".
        _text = Marshal.PtrToStringUni(output, dataSize + 1)
        Marshal.FreeBSTR(output)

        If _text.Length > 0 Then _text = _text.Substring(0, _text.Length - 1)

        dataSize = defaultTextLength
        _className = New String(" "c, dataSize)

        GetClassName(_handle, _className, dataSize)

        ' Padding spaces are trimmed first, and then the last remaining character is removed.
        _className = _className.Trim()
        If _className.Length > 0 Then _className = _className.Substring(0, _className.Length - 1)

        Return True
    End Function

    ''' <summary>
    ''' Replaces the window's text by selecting the old text and pasting the new value, keeping the
    ''' user's clipboard contents.
    ''' </summary>
    Public Sub SetTextUsingClipboard(ByVal value As String)
        ' The old length is taken before _text is overwritten, because the selection below is
        ' based on it.
        Dim length As Integer = _text.Length
        Dim oldText As String = _text
        _text = value
        Dim obj As IDataObject = Nothing
        Try
            ' This returns before the clipboard is touched, so an invalid handle leaves the
            ' user's clipboard unchanged.
            If Not IsWindow(_handle) Then
                Trace.TraceInformation("Window handle was invalid. Unable to paste text.", Me.GetType().Name)
                Return
            End If
            SetFocus(_handle)

            ' Saved so the user's clipboard can be put back after the paste or on failure.
            obj = Clipboard.GetDataObject()
            Clipboard.Clear()
            Clipboard.SetText(_text)
            ' Selects from 0 to the old length plus one. For old text "abc" the range is 0 to 4,
            ' so the paste replaces the whole old text.
            SendMessage(_handle, WindowsMessage.EM_SETSEL, IntPtr.Zero, New IntPtr(length + 1))

            Trace.TraceInformation("Sending WM_PASTE to Window handle: " & Convert.ToString(_handle.ToInt32(), 16), Me.GetType().Name)
            SendMessage(_handle, WindowsMessage.WM_PASTE, IntPtr.Zero, IntPtr.Zero)
            Clipboard.Clear()
            Clipboard.SetDataObject(obj)
        Catch e As Exception
            Trace.TraceError(e.Message, Me.GetType().Name)
            Trace.TraceError(e.StackTrace, Me.GetType().Name)
            _text = oldText
            If obj IsNot Nothing Then
                Try
                    Clipboard.SetDataObject(obj)
                Catch restoreError As Exception
                    Trace.TraceError(restoreError.Message, Me.GetType().Name)
                End Try
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Searches only this window's own list, ignores case by comparing uppercase forms, and returns
    ''' the first match or Nothing.
    ''' </summary>
    Public Function GetChildByText(ByVal title As String) As Window
        For Each c As Window In _children
            If c.Text.ToUpper().Equals(title.ToUpper()) Then
                Return c
            End If
        Next
        Return Nothing
    End Function

    Public Function GetChildByClassName(ByVal className As String) As Window
        For Each c As Window In _children
            If c.ClassName.ToUpper().Equals(className.ToUpper()) Then
                Return c
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns every match in enumeration order, or an empty array when none match.
    ''' </summary>
    Public Function GetChildrenByText(ByVal title As String) As Window()
        Dim windows As New List(Of Window)
        For Each c As Window In _children
            If c.Text.ToUpper().Equals(title.ToUpper()) Then
                windows.Add(c)
            End If
        Next
        Return windows.ToArray()
    End Function

    Public Function GetChildrenByClassName(ByVal className As String) As Window()
        Dim windows As New List(Of Window)
        For Each c As Window In _children
            If c.ClassName.ToUpper().Equals(className.ToUpper()) Then
                windows.Add(c)
            End If
        Next
        Return windows.ToArray()
    End Function
End Class

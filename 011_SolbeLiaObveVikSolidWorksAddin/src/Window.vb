''' <summary>
''' Wraps a native window handle so callers can find windows and controls by class name and optional
''' exact text, read their text and class, and push new text into them. FindWindows scans top-level
''' windows of one process and FindChild scans descendants, both through user32 enumerators whose
''' lambdas read each candidate's class name and text the same way. Matches become Window objects
''' whose constructor reads text and class name once. Setting Text runs the input steps enabled in
''' the shared SetTextMode flags, always in the same order.
''' </summary>
Public Class Window

  ''' <summary>
  ''' Character count of the space-filled buffers given to GetClassName; longer class names are cut
  ''' off by the API.
  ''' </summary>
  Private Const defaultTextLength As Integer = 260

  Private _handle As IntPtr
  Private _classNameToFind As String
  Private _className As String = String.Empty
  Private _textToFind As String
  Private _text As String = String.Empty
  ''' <summary>
  ''' When True, the CutPaste step of the Text setter ends with a Return key-down sent to the
  ''' control.
  ''' </summary>
  Private _applyReturnKey As Boolean

  ''' <summary>
  ''' Private, so instances come only from FindChild and FindWindows; text and class name are read
  ''' here and not refreshed later.
  ''' </summary>
  Private Sub New(handle As IntPtr)
    _handle = handle
    ObtainWindowInformation()
  End Sub

  Public ReadOnly Property Handle As IntPtr
    Get
      Return _handle
    End Get
  End Property

  Public ReadOnly Property ClassName As String
    Get
      Return _className
    End Get
  End Property

  Public Property ApplyReturnKey As Boolean
    Get
      Return _applyReturnKey
    End Get
    Set(value As Boolean)
      _applyReturnKey = value
    End Set
  End Property

  ''' <summary>
  ''' Getting returns the value cached at construction or by the last set; setting stores the value
  ''' first, so the getter reports it even if the control ignores it.
  ''' </summary>
  Public Property Text As String
    Get
      Return _text
    End Get
    Set(value As String)
      _text = value

      ' Each step runs only if its bit is in the shared SetTextMode; a mode of 3 (SetFocus Or
      ' SendMessage) focuses and sends WM_SETTEXT and skips the rest.
      If ((SetTextMode And SetTextMode.SetFocus) = SetTextMode.SetFocus) Then
        Window.SetFocus(_handle)
      End If

      ' The unmanaged UTF-16 copy is made whatever the mode and is released only after every step,
      ' at the end of the setter.
      Dim bufferPointer As IntPtr = Runtime.InteropServices.Marshal.StringToHGlobalUni(_text)

      If ((SetTextMode And SetTextMode.SendMessage) = SetTextMode.SendMessage) Then
        Dim sendMessageResult As Integer = Window.SendMessage(_handle, WindowsMessage.WM_SETTEXT, 0, bufferPointer)
        Diagnostics.Trace.WriteLine("SendMessage returned " & sendMessageResult)
      End If

      If ((SetTextMode And SetTextMode.SetWindowText) = SetTextMode.SetWindowText) Then
        Window.SetWindowText(_handle, _text)
      End If

      If ((SetTextMode And SetTextMode.SelectText) = SetTextMode.SelectText) Then
        ' Selects the characters between position 0 and the new text's length, so the cut below
        ' acts on that range.
        Window.SendMessage(_handle, WindowsMessage.EM_SETSEL, _text.Length, IntPtr.Zero)
      End If

      ' WM_CUT moves the selection to the clipboard, WM_CLEAR deletes any remaining selection and
      ' WM_PASTE inserts the clipboard again, so the text passes through the clipboard, which
      ' still holds it afterward.
      If ((SetTextMode And SetTextMode.CutPaste) = SetTextMode.CutPaste) Then
        Window.SendMessage(_handle, WindowsMessage.WM_CUT, 0, IntPtr.Zero)
        Window.SendMessage(_handle, WindowsMessage.WM_CLEAR, 0, IntPtr.Zero)
        Window.SendMessage(_handle, WindowsMessage.WM_PASTE, 0, IntPtr.Zero)
        If _applyReturnKey Then
          Window.SendMessage(_handle, WindowsMessage.WM_KEYDOWN, WindowsMessage.VK_RETURN, IntPtr.Zero)
        End If
      End If

      Runtime.InteropServices.Marshal.FreeHGlobal(bufferPointer)
    End Set
  End Property

  ''' <summary>
  ''' Shared by all Window instances; the default combines all five flags (31), so every step runs
  ''' unless a caller narrows it.
  ''' </summary>
  Public Shared Property SetTextMode As SetTextMode = SetTextMode.SetFocus Or SetTextMode.SendMessage Or SetTextMode.SetWindowText Or SetTextMode.SelectText Or SetTextMode.CutPaste

  ''' <summary>
  ''' Fills _text and _className for the handle; a zero handle returns False and leaves both as
  ''' empty strings. The constructor ignores the result.
  ''' </summary>
  Private Function ObtainWindowInformation() As Boolean
    If _handle = IntPtr.Zero Then
      Return False
    End If

    Dim textBuffer As String = StrDup(defaultTextLength, " ")
    Dim length As Long = Window.SendMessage(_handle, WindowsMessage.WM_GETTEXTLENGTH, 0, IntPtr.Zero)
    ' The buffer is one character longer than the reported length to leave room for the
    ' terminator; for the text "OK" the length is 2, the buffer 3 characters, and exactly 2 are
    ' read back.
    _text = StrDup(CInt(length + 1), " ")
    Dim _text_ptr As IntPtr = Runtime.InteropServices.Marshal.StringToBSTR(_text)
    Window.SendMessage(_handle, WindowsMessage.WM_GETTEXT, CInt(length + 1), _text_ptr)
    _text = Runtime.InteropServices.Marshal.PtrToStringUni(_text_ptr, CInt(length))
    Runtime.InteropServices.Marshal.FreeBSTR(_text_ptr)

    length = defaultTextLength
    _className = StrDup(CInt(length), " ")
    Window.GetClassName(_handle, _className, CInt(length))
    ' Trims the padding and drops one trailing character; FindChild, FindWindows and EnumChildren
    ' repeat these steps so class names compare the same way everywhere.
    _className = _className.Trim()
    If _className.Length > 0 Then
      _className = _className.Substring(0, _className.Length - 1)
    End If

    Return True
  End Function

  ''' <summary>
  ''' Calls back once per descendant control with its class name, its text (empty when the control
  ''' reports zero length) and its depth, in EnumChildWindows order.
  ''' </summary>
  Public Sub EnumChildren(callback As Action(Of String, String, Integer))
    Dim depth As Integer = 0
    Dim childProc As EnumWindowsProc
    childProc = Function(hWnd As IntPtr, ByVal lParam As Integer) As Boolean
                  ' Depth counts the parents between the control and this window, so controls
                  ' inside a child report one more than the child.
                  depth = 0
                  ' Walks ancestors upward until this window or a zero handle is reached; a
                  ' control inside a group box that sits directly in this window gets depth 1, a
                  ' direct child gets 0.
                  Dim parentHandle As IntPtr = GetAncestor(hWnd, 1)
                  While parentHandle <> IntPtr.Zero AndAlso parentHandle <> _handle
                    depth += 1
                    parentHandle = GetAncestor(parentHandle, 1)
                  End While
                  Dim textBuffer As String = StrDup(defaultTextLength, " ")
                  Dim length As Integer = defaultTextLength
                  Dim className As String = StrDup(length, " ")
                  GetClassName(hWnd, className, length)
                  className = className.Trim()
                  If className.Length > 0 Then
                    className = className.Substring(0, className.Length - 1)
                  End If

                  length = SendMessage(hWnd, WindowsMessage.WM_GETTEXTLENGTH, 0, IntPtr.Zero)
                  If length > 0 Then
                    Dim text As String = StrDup(length + 1, " ")
                    Dim _text_ptr As IntPtr = Runtime.InteropServices.Marshal.StringToBSTR(text)
                    SendMessage(hWnd, WindowsMessage.WM_GETTEXT, length + 1, _text_ptr)
                    text = Runtime.InteropServices.Marshal.PtrToStringUni(_text_ptr, length)
                    Runtime.InteropServices.Marshal.FreeBSTR(_text_ptr)
                    callback(className, text, depth)
                  Else
                    callback(className, String.Empty, depth)
                  End If
                  ' EnumChildWindows already visits nested controls, so no nested call is made.
                  Return True
                End Function
    EnumChildWindows(_handle, childProc, 0)
  End Sub

  ''' <summary>
  ''' Searches all descendants, not just direct children, and returns the first match or Nothing; a
  ''' Nothing textToFind matches on class name alone, otherwise the text must be equal.
  ''' </summary>
  Public Function FindChild(classNameToFind As String, Optional textToFind As String = Nothing) As Window
    Dim foundWindow As Window = Nothing
    EnumChildWindows(_handle,
      Function(hWnd As IntPtr, ByVal lParam As Integer) As Boolean
        Dim textBuffer As String = StrDup(defaultTextLength, " ")
        Dim length As Integer = defaultTextLength
        Dim className As String = StrDup(length, " ")
        GetClassName(hWnd, className, length)
        className = className.Trim()
        If className.Length > 0 Then
          className = className.Substring(0, className.Length - 1)
        End If
        If className = classNameToFind Then
          If textToFind Is Nothing Then
            foundWindow = New Window(hWnd)
            ' Returning False stops EnumChildWindows, so later matches are never visited.
            Return False
          Else
            length = SendMessage(hWnd, WindowsMessage.WM_GETTEXTLENGTH, 0, IntPtr.Zero)
            Dim _text_ptr As IntPtr = Runtime.InteropServices.Marshal.StringToBSTR(StrDup(length + 1, " "))
            SendMessage(hWnd, WindowsMessage.WM_GETTEXT, length + 1, _text_ptr)
            Dim childText As String = Runtime.InteropServices.Marshal.PtrToStringUni(_text_ptr, length)
            Runtime.InteropServices.Marshal.FreeBSTR(_text_ptr)
            If childText = textToFind Then
              foundWindow = New Window(hWnd)
              Return False
            End If
          End If
        End If
        Return True
      End Function,
      0)
    Return foundWindow
  End Function

  ''' <summary>
  ''' Scans only top-level windows, skips those of other processes before any class check, and
  ''' collects every match; the result is an empty list when nothing matches.
  ''' </summary>
  Public Shared Function FindWindows(classNameToFind As String, processId As Integer, Optional textToFind As String = Nothing) As IEnumerable(Of Window)
    Dim matchedWindows As List(Of Window) = New List(Of Window)
    EnumWindows(
      Function(hWnd As IntPtr, ByVal lParam As Integer) As Boolean
        Dim windowProcessId As Integer
        GetWindowThreadProcessId(hWnd, windowProcessId)
        Dim length As Integer
        If windowProcessId <> processId Then
          Return True
        End If

        Dim textBuffer As String = StrDup(length, " ")
        length = defaultTextLength
        Dim className As String = StrDup(length, " ")
        GetClassName(hWnd, className, length)
        className = className.Trim()
        If className.Length > 0 Then
          className = className.Substring(0, className.Length - 1)
        End If

        If className = classNameToFind Then
          If textToFind Is Nothing Then
            matchedWindows.Add(New Window(hWnd))
          Else
            length = SendMessage(hWnd, WindowsMessage.WM_GETTEXTLENGTH, 0, IntPtr.Zero)
            Dim _text_ptr As IntPtr = Runtime.InteropServices.Marshal.StringToBSTR(StrDup(length + 1, " "))
            SendMessage(hWnd, WindowsMessage.WM_GETTEXT, length + 1, _text_ptr)
            Dim windowText As String = Runtime.InteropServices.Marshal.PtrToStringUni(_text_ptr, length)
            Runtime.InteropServices.Marshal.FreeBSTR(_text_ptr)
            If windowText = textToFind Then
              matchedWindows.Add(New Window(hWnd))
            End If
          End If
        End If
        ' Always continues, so the whole top-level list is visited.
        Return True
      End Function,
      0)
    Return matchedWindows
  End Function

  Private Declare Auto Function EnumWindows Lib "user32.dll" (lpEnumFunc As EnumWindowsProc, lparam As Integer) As Integer
  Private Declare Auto Function EnumChildWindows Lib "user32.dll" (hWndParent As IntPtr, lpEnumFunc As EnumWindowsProc, lparam As Integer) As Integer
  Private Declare Auto Function GetClassName Lib "user32.dll" (hWnd As IntPtr, lpClassName As String, nMaxCount As Integer) As Integer
  Private Declare Auto Function SendMessage Lib "user32.dll" (hWnd As IntPtr, Msg As Integer, wParam As Integer, lParam As IntPtr) As Integer
  Private Declare Auto Function SetFocus Lib "user32.dll" (hWnd As IntPtr) As Integer
  Private Declare Auto Function SetWindowText Lib "user32.dll" (hWnd As IntPtr, text As String) As Integer
  Private Declare Auto Function GetWindowThreadProcessId Lib "user32.dll" (hWnd As IntPtr, ByRef lpdwProcessId As Integer) As Integer
  Private Declare Auto Function GetAncestor Lib "user32.dll" (hWnd As IntPtr, gaFlags As Integer) As IntPtr

  ''' <summary>
  ''' Return True to continue enumeration and False to stop it; lParam is always passed as 0 here.
  ''' </summary>
  Private Delegate Function EnumWindowsProc(hWnd As IntPtr, lParam As Integer) As Boolean
  Private Enum WindowsMessage As Integer
    WM_SETTEXT = &HC
    WM_GETTEXT = &HD
    WM_GETTEXTLENGTH = &HE
    WM_CUT = &H300
    WM_COPY = &H301
    WM_PASTE = &H302
    WM_CLEAR = &H303
    EM_SETSEL = &HB1
    WM_KEYDOWN = &H100
    WM_KEYUP = &H101
    ''' <summary>
    ''' VK_RETURN is a virtual-key code rather than a message; it is used only as the wParam of
    ''' WM_KEYDOWN.
    ''' </summary>
    VK_RETURN = &HD
  End Enum

End Class

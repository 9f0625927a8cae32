''' <summary>
''' Wraps a Win32 window handle, capturing its text and class name once when it is constructed and
''' letting callers push new text through the steps chosen by a shared mode. Instances come only
''' from the shared FindWindows search over top-level windows or from FindChild on an existing
''' instance, both matching on exact class name and optionally exact text. EnumChildren walks the
''' descendants of a window depth first, reporting each one's class, text and nesting depth. Text
''' reads follow one pattern: ask for the length, allocate one extra character for the terminator,
''' fetch, then copy back that many characters.
''' </summary>
Public Class Window

#Region "Win32 Information"

  ''' <summary>
  ''' Size in characters of the buffer handed to GetClassName; longer class names are cut to fit.
  ''' </summary>
  Private Const defaultTextLength As Integer = 260

#End Region ' Win32 Information

#Region "Win32 Calls"

  ''' <summary>
  ''' Callback signature shared by EnumWindows and EnumChildWindows; returning True continues the
  ''' enumeration, False stops it.
  ''' </summary>
  Private Delegate Function EnumWindowsProc( _
      ByVal hWnd As IntPtr, ByVal lParam As Int32) As Boolean

  Private Declare Auto Function EnumWindows Lib "user32.dll" (ByVal lpEnumFunc As EnumWindowsProc, ByVal lparam As Int32) As Int32
  Private Declare Auto Function EnumChildWindows Lib "user32.dll" (ByVal hWndParent As IntPtr, ByVal lpEnumFunc As EnumWindowsProc, ByVal lparam As Int32) As Int32
  Private Declare Auto Function GetClassName Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal lpClassName As String, ByVal nMaxCount As Int32) As Int32
  'Win32 API To Send Messages To Windows Programmatically
  Private Declare Auto Function SendMessage Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal Msg As Int32, ByVal wParam As Int32, ByVal lParam As IntPtr) As Int32
  Private Declare Auto Function SetFocus Lib "user32.dll" (ByVal hWnd As IntPtr) As Int32
  Private Declare Auto Function SetWindowText Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal text As String) As Int32
  ''' <summary>
  ''' EnumChildren calls this with flag 1 (GA_PARENT) to get a window's direct parent.
  ''' </summary>
  Private Declare Auto Function GetAncestor Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal gaFlags As Int32) As IntPtr

  Private Enum WindowsMessage
    'Windows Messages
    WM_SETTEXT = &HC
    WM_GETTEXT = &HD
    WM_GETTEXTLENGTH = &HE
    WM_CUT = &H300
    WM_COPY = &H301
    WM_PASTE = &H302
    WM_CLEAR = &H303

    'Edit Messages
    EM_SETSEL = &HB1
  End Enum

#End Region ' Win32 Calls

#Region "Members"

  ''' <summary>
  ''' Shared by every Window, so changing it affects all later Text assignments in the process; the
  ''' default value 3 means focus the window, then send WM_SETTEXT.
  ''' </summary>
  Private Shared _setTextMode As SetTextMode = SetTextMode.SetFocus Or SetTextMode.SendMessage
  Private _classNameToFind As String
  Private _className As String = String.Empty
  Private _handle As IntPtr
  Private _text As String = String.Empty
  Private _textToFind As String

#End Region ' Members

#Region "Construction"

  ''' <summary>
  ''' Private, so instances exist only through the search methods; text and class name are read once
  ''' here and are not refreshed afterwards.
  ''' </summary>
  Private Sub New(ByVal handle As IntPtr)
    _handle = handle
    ObtainWindowInformation()
  End Sub

#End Region ' Construction

#Region "Properties"

  Public ReadOnly Property Handle As IntPtr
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
      ' The cached value is updated before any call is made, so Text returns the new value even if
      ' the window ignores it.
      _text = value

      ' Each flag is tested separately and the steps run in a fixed order: focus, WM_SETTEXT,
      ' SetWindowText, select, then cut/clear/paste. For example, mode 12 skips focus and
      ' WM_SETTEXT and runs SetWindowText followed by the selection.
      If (SetTextMode And SetTextMode.SetFocus) = SetTextMode.SetFocus Then
        SetFocus(_handle)
      End If

      ' necessary to convert to a Win32 compatible string e.g. for MSAgent1.5
      Dim textUnsafe As IntPtr = System.Runtime.InteropServices.Marshal.StringToHGlobalUni(_text)

      ' Only this step consumes the unmanaged copy; WM_SETTEXT reads the string through the
      ' pointer, so it must stay allocated until this call returns.
      If (SetTextMode And SetTextMode.SendMessage) = SetTextMode.SendMessage Then
        Dim sendMessageResult As Integer = SendMessage(_handle, WindowsMessage.WM_SETTEXT, 0, textUnsafe)
        System.Diagnostics.Trace.WriteLine("SendMessage returned " & sendMessageResult)
      End If

      If (SetTextMode And SetTextMode.SetWindowText) = SetTextMode.SetWindowText Then
        SetWindowText(_handle, _text)
      End If

      ' EM_SETSEL with start at the text length and end at 0 selects the range between them, which
      ' is the whole new text.
      If (SetTextMode And SetTextMode.SelectText) = SetTextMode.SelectText Then
        SendMessage(_handle, WindowsMessage.EM_SETSEL, _text.Length, IntPtr.Zero)
      End If

      ' Cut, clear and paste act on whatever is currently selected, which is why the selection
      ' step comes before this one.
      If (SetTextMode And SetTextMode.CutPaste) = SetTextMode.CutPaste Then
        'Cut To Clipboard
        SendMessage(_handle, WindowsMessage.WM_CUT, 0, IntPtr.Zero)
        'Clear Selection
        SendMessage(_handle, WindowsMessage.WM_CLEAR, 0, IntPtr.Zero)
        'Paste From Clipboard
        SendMessage(_handle, WindowsMessage.WM_PASTE, 0, IntPtr.Zero)
      End If

      ' Freed whether or not any SendMessage step used the pointer.
      System.Runtime.InteropServices.Marshal.FreeHGlobal(textUnsafe)
    End Set
  End Property

  ''' <summary>
  ''' Setting this changes the Text setter of every instance, not just one window.
  ''' </summary>
  Public Shared Property SetTextMode() As SetTextMode
    Get
      Return _setTextMode
    End Get
    Set(ByVal value As SetTextMode)
      _setTextMode = value
    End Set
  End Property

#End Region ' Properties

#Region "Implementation"

  ''' <summary>
  ''' Fills _text and _className from the live window. For a zero handle it returns False without
  ''' touching them, so both stay empty strings; the constructor ignores the result.
  ''' </summary>
  Private Function ObtainWindowInformation() As Boolean

    If _handle = IntPtr.Zero Then
      Return False
    End If

    Dim buffer As String = New String(" "c, defaultTextLength)

    'Obtain the Text of this window
    Dim len As Long = SendMessage(_handle, WindowsMessage.WM_GETTEXTLENGTH, 0, IntPtr.Zero)
    ' Example: a window titled "OK" reports length 2, so a 3-character buffer is allocated,
    ' WM_GETTEXT may write 3 characters including the terminator, and 2 characters are copied
    ' back.
    _text = New String(" "c, len + 1)
    Dim l As Int32
    'Get Text Into The Allocated BSTR Buffer
    Dim lpBuffer As IntPtr = System.Runtime.InteropServices.Marshal.StringToBSTR(_text)
    SendMessage(_handle, WindowsMessage.WM_GETTEXT, len + 1, lpBuffer)
    'Go From BSTR To .NET String 
    _text = System.Runtime.InteropServices.Marshal.PtrToStringUni(lpBuffer, len)
    System.Runtime.InteropServices.Marshal.FreeBSTR(lpBuffer)

    'Obtain the Class Name of this window
    len = defaultTextLength
    _className = New String(" "c, len)
    l = GetClassName(_handle, _className, len)
    ' The buffer starts as spaces, so trimming removes the unused padding; the last remaining
    ' character, the terminator written after the name, is then dropped, turning "Edit" plus
    ' terminator into "Edit".
    _className = _className.Trim()
    If _className.Length > 0 Then _className = _className.Substring(0, _className.Length - 1)

    Return True
  End Function

#End Region ' Implementation

#Region "Enumeration"

  ''' <summary>
  ''' Enumerates every top-level window and returns all whose class name equals classNameToFind;
  ''' when textToFind is given, the window's current text must also equal it. Returns an empty list,
  ''' not Nothing, when no window matches.
  ''' </summary>
  Public Shared Function FindWindows(ByVal classNameToFind As String,
                                     Optional ByVal textToFind As String = Nothing) As IEnumerable(Of Window)
    Dim returnList As New List(Of Window)
    EnumWindows(Function(hWnd As IntPtr, lParam As Int32) As Boolean

                  Dim buffer As String
                  Dim s As String
                  Dim l As Integer
                  Dim len As Integer
                  buffer = New String(" "c, len)

                  len = defaultTextLength
                  s = New String(" "c, len)
                  l = GetClassName(hWnd, s, len)
                  s = s.Trim()
                  If s.Length > 0 Then s = s.Substring(0, s.Length - 1)

                  If s = classNameToFind Then
                    ' Nothing accepts any text; an empty string matches only windows whose text is
                    ' empty.
                    If (textToFind Is Nothing) Then
                      returnList.Add(New Window(hWnd))
                    Else
                      ' Text is read only for windows whose class already matched, so other
                      ' windows get no extra messages.
                      Dim Size As Integer = SendMessage(hWnd, WindowsMessage.WM_GETTEXTLENGTH, 0, IntPtr.Zero)
                      Dim ss As String = New String(" "c, Size + 1)
                      'Get Text Into The Allocated BSTR Buffer
                      Dim lpBuffer As IntPtr = System.Runtime.InteropServices.Marshal.StringToBSTR(ss)
                      SendMessage(hWnd, WindowsMessage.WM_GETTEXT, Size + 1, lpBuffer)
                      'Go From BSTR To .NET String
                      ss = System.Runtime.InteropServices.Marshal.PtrToStringUni(lpBuffer, Size)
                      System.Runtime.InteropServices.Marshal.FreeBSTR(lpBuffer)
                      If ss = textToFind Then
                        returnList.Add(New Window(hWnd))
                      End If
                    End If
                  End If

                  ' Always True, so the enumeration visits every top-level window and collects all
                  ' matches rather than stopping at the first.
                  Return True
                End Function, 0)

    Return returnList
  End Function


  ''' <summary>
  ''' Reports each descendant once, depth first with a parent before its children, passing class
  ''' name, text and depth: direct children of this window get level 0 and their children level 1.
  ''' </summary>
  Public Sub EnumChildren(ByVal callback As Action(Of String, String, Integer))
    Dim level As Integer
    Dim parent As IntPtr = _handle
    Dim enumChildWindowsCallback As EnumWindowsProc
    enumChildWindowsCallback = Function(hWnd As IntPtr, lParam As Int32) As Boolean

                                 ' EnumChildWindows already walks all descendants, not only direct
                                 ' children; skipping windows whose parent differs from the
                                 ' current one stops a window being reported again under its
                                 ' ancestors, while the explicit recursion below covers deeper
                                 ' levels.
                                 If GetAncestor(hWnd, 1) <> parent Then Return True

                                 Dim buffer As String = New String(" "c, defaultTextLength)
                                 Dim s As String
                                 Dim len As Integer

                                 len = defaultTextLength
                                 s = New String(" "c, len)
                                 Dim l As Integer = GetClassName(hWnd, s, len)
                                 s = s.Trim()
                                 If s.Length > 0 Then s = s.Substring(0, s.Length - 1)


                                 'Get Text Into The Allocated BSTR Buffer
                                 Dim Size As Integer = SendMessage(hWnd, WindowsMessage.WM_GETTEXTLENGTH, 0, IntPtr.Zero)
                                 ' Windows that report zero length skip the text read and are
                                 ' passed an empty string.
                                 If Size > 0 Then
                                   Dim ss As String = New String(" "c, Size + 1)
                                   Dim lpBuffer As IntPtr = System.Runtime.InteropServices.Marshal.StringToBSTR(ss)
                                   SendMessage(hWnd, WindowsMessage.WM_GETTEXT, Size + 1, lpBuffer)
                                   'Go From BSTR To .NET String
                                   ss = System.Runtime.InteropServices.Marshal.PtrToStringUni(lpBuffer, Size)
                                   System.Runtime.InteropServices.Marshal.FreeBSTR(lpBuffer)
                                   'Send everything from the child on down.
                                   callback(s, ss, level)
                                 Else
                                   callback(s, String.Empty, level)
                                 End If

                                 ' parent and level are captured variables shared by every nested
                                 ' call, so they are saved and restored around the recursion;
                                 ' without the restore, siblings visited afterwards would be
                                 ' filtered against the wrong parent and given the wrong depth.
                                 level += 1
                                 Dim outerParent As IntPtr = parent
                                 parent = hWnd
                                 EnumChildWindows(hWnd, enumChildWindowsCallback, 0)
                                 parent = outerParent
                                 level -= 1

                                 Return True
                               End Function
    ' The callback refers to itself through this variable for the recursion, which is why it is
    ' declared before being assigned.
    EnumChildWindows(_handle, enumChildWindowsCallback, 0)
  End Sub


  ''' <summary>
  ''' Returns the first descendant, at any depth and in EnumChildWindows order, whose class name
  ''' matches and, if textToFind is given, whose text matches too; returns Nothing if none does.
  ''' </summary>
  Public Function FindChild(ByVal classNameToFind As String,
                            Optional ByVal textToFind As String = Nothing) As Window
    Dim returnWindow As Window = Nothing
    EnumChildWindows(_handle, Function(hWnd As IntPtr, lParam As Int32) As Boolean

                                Dim buffer As String = New String(" "c, defaultTextLength)
                                Dim s As String
                                Dim len As Integer

                                len = defaultTextLength
                                s = New String(" "c, len)
                                Dim l As Integer = GetClassName(hWnd, s, len)
                                s = s.Trim()
                                If s.Length > 0 Then s = s.Substring(0, s.Length - 1)

                                If s = classNameToFind Then
                                  If (textToFind Is Nothing) Then
                                    returnWindow = New Window(hWnd)
                                    ' Returning False stops the enumeration, so only the first
                                    ' match is kept.
                                    Return False
                                  Else
                                    Dim size As Integer = SendMessage(hWnd, WindowsMessage.WM_GETTEXTLENGTH, 0, IntPtr.Zero)
                                    Dim ss As String = New String(" "c, size + 1)
                                    'Get Text Into The Allocated BSTR Buffer
                                    Dim lpBuffer As IntPtr = System.Runtime.InteropServices.Marshal.StringToBSTR(ss)
                                    SendMessage(hWnd, WindowsMessage.WM_GETTEXT, size + 1, lpBuffer)
                                    'Go From BSTR To .NET String
                                    ss = System.Runtime.InteropServices.Marshal.PtrToStringUni(lpBuffer, size)
                                    System.Runtime.InteropServices.Marshal.FreeBSTR(lpBuffer)
                                    If ss = textToFind Then
                                      returnWindow = New Window(hWnd)
                                      Return False
                                    End If
                                  End If
                                End If
                                Return True

                              End Function, 0)
    Return returnWindow
  End Function

#End Region ' Enumeration
End Class

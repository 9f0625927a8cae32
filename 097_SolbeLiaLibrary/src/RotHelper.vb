' Registers objects in the COM Running Object Table under an item moniker built from a name, finds
' registered objects whose display names start with that name, and revokes registrations by
' cookie. The cookie returned by AddToROT is the handle RemoveFromROT needs. Each COM interface
' obtained along the way is released in Finally blocks, so an exception does not leave references
' held.
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes

''' <summary>
''' Provides methods to add, retrieve, and remove COM objects to the 
''' Windows Running Object Table (ROT).
''' </summary>
Public Class RotHelper

    ' fields
    Private Const ROTFLAGS_REGISTRATIONKEEPSALIVE As Integer = &H1

    Private Const ROTFLAGS_ALLOWANYCLIENT As Integer = &H2

    ' methods
    Public Shared Function AddToROT(thisObjectName As String, objToRegister As Object) As Integer

        Dim cookie As Integer

        Dim rot As IRunningObjectTable = Nothing

        Dim moniker As IMoniker = Nothing

        Try

            rot = GetRunningObjectTable(0)

            ' The "!" delimiter gives a display name of "!" followed by the name, which is the
            ' prefix GetRunningObjects looks for.
            moniker = CreateItemMoniker("!",
                                        thisObjectName)

            ' The keep-alive flag makes the table hold a strong reference to the object until
            ' RemoveFromROT revokes the cookie.
            cookie = rot.Register(ROTFLAGS_REGISTRATIONKEEPSALIVE,
                                  objToRegister,
                                  moniker)

        Finally

            If moniker IsNot Nothing Then

                Marshal.ReleaseComObject(moniker)

            End If

            If rot IsNot Nothing Then

                Marshal.ReleaseComObject(rot)

            End If

        End Try

        Return cookie

    End Function

    Public Shared Function GetRunningObjects(Of T As Class)(thisObjectName As String) As IEnumerable(Of T)

        Dim items As List(Of T) = New List(Of T)()

        Dim rot As IRunningObjectTable = Nothing

        Dim monikerTable As IEnumMoniker = Nothing

        ' The array has two slots, but Next fetches one moniker at a time into slot 0, the only
        ' slot used.
        Dim monikers(1) As IMoniker

        Try

            rot = GetRunningObjectTable(0)

            rot.EnumRunning(monikerTable)

            monikerTable.Reset()

            Dim fetched As IntPtr = IntPtr.Zero

            ' Next returns 0 (S_OK) while it fetched a moniker and a nonzero S_FALSE when the
            ' enumeration is exhausted, which ends the loop.
            While monikerTable.Next(1,
                                    monikers,
                                    fetched) = 0

                Dim context As IBindCtx = CreateBindCtx(0)

                Dim displayName As String = ""

                monikers(0).GetDisplayName(context,
                                           Nothing,
                                           displayName)

                ' The match is by prefix, so a search for "Doc" also finds an object registered as
                ' "Doc2". Found objects that are not of type T are skipped.
                If displayName.StartsWith("!" + thisObjectName) Then

                    Dim foundObject As Object = Nothing

                    rot.GetObject(monikers(0),
                                  foundObject)

                    Dim item As T = TryCast(foundObject, T)

                    If Not item Is Nothing Then

                        items.Add(item)

                    End If

                End If

                ' The bind context and moniker are released and the slot is cleared on each pass.
                ' The Finally block therefore releases a moniker only when an exception left one
                ' in the slot.
                Marshal.ReleaseComObject(context)

                Marshal.ReleaseComObject(monikers(0))

                monikers(0) = Nothing

            End While

            Return items

        Finally

            If rot IsNot Nothing Then

                Marshal.ReleaseComObject(rot)

            End If

            If monikerTable IsNot Nothing Then

                Marshal.ReleaseComObject(monikerTable)

            End If

            If monikers(0) IsNot Nothing Then

                Marshal.ReleaseComObject(monikers(0))

            End If

        End Try

    End Function

    Public Shared Sub RemoveFromROT(cookie As Integer)

        ' A zero cookie is treated as no registration, and the method then does nothing.
        If Not cookie = 0 Then

            Dim rot As IRunningObjectTable = Nothing

            Try

                rot = GetRunningObjectTable(0)

                rot.Revoke(cookie)

            Finally

                If Not rot Is Nothing Then

                    Marshal.ReleaseComObject(rot)

                End If

            End Try

        End If

    End Sub

    ''' <summary>
    ''' With PreserveSig False, a failing HRESULT becomes an exception, and the native out parameter
    ''' becomes the function's return value.
    ''' </summary>
    <DllImport("ole32.dll",
               ExactSpelling:=True,
               PreserveSig:=False)>
    Private Shared Function GetRunningObjectTable(reserved As Integer) As IRunningObjectTable

    End Function

    <DllImport("ole32.dll",
               ExactSpelling:=True,
               CharSet:=CharSet.Unicode,
               PreserveSig:=False)>
    Private Shared Function CreateItemMoniker(lpszDelim As String,
                                              lpszItem As String) As IMoniker

    End Function

    <DllImport("ole32.dll",
               ExactSpelling:=True,
               PreserveSig:=False)>
    Private Shared Function CreateBindCtx(reserved As Integer) As IBindCtx

    End Function

End Class

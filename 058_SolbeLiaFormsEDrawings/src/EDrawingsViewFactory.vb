' Finds and builds a host for the newest viewer control registered on the machine.
' CreateEdrawingsViewer pairs versions 18 through 26 with their interop types and tries them from
' 26 downward. For each version, EDrawingsVersion checks for a versioned key under
' HKEY_CLASSES_ROOT and reads the CLSID from it to build an EDrawingsHost. The first host built is
' returned. Nothing means no version worked, and each miss is traced.
Imports Microsoft.Win32

Public Class EDrawingsViewFactory
    Public Shared Function CreateEdrawingsViewer() As EDrawingsHost

        Dim versions As New List(Of EDrawingsVersion) From {
            New EDrawingsVersion(18, GetType(EModelView.v2018.Interop.EModelViewControl)),
            New EDrawingsVersion(19, GetType(EModelView.v2019.Interop.EModelViewControl)),
            New EDrawingsVersion(20, GetType(EModelView.v2020.Interop.EModelViewControl)),
            New EDrawingsVersion(21, GetType(EModelView.v2021.Interop.EModelViewControl)),
            New EDrawingsVersion(22, GetType(EModelView.v2022.Interop.EModelViewControl)),
            New EDrawingsVersion(23, GetType(EModelView.v2023.Interop.EModelViewControl)),
            New EDrawingsVersion(24, GetType(EModelView.v2024.Interop.EModelViewControl)),
            New EDrawingsVersion(25, GetType(EModelView.v2025.Interop.EModelViewControl)),
            New EDrawingsVersion(26, GetType(EModelView.v2026.Interop.EModelViewControl))
        }

        ' Descending order makes the newest installed version win. For example, with 24 and 22
        ' registered, 26 and 25 log not found, 24 is returned, and 22 is never tried.
        For Each v In versions.OrderByDescending(Function(x) x.Version)
            Trace.TraceInformation("Trying to create EDrawings viewer version {0}...", v.Version)
            If v.Exists Then
                Dim viewer = v.CreateViewer()
                If viewer Is Nothing Then
                    Trace.TraceError("Failed to create EDrawings viewer version {0}.", v.Version)
                    ' If a registered version cannot produce a host, the search falls through to
                    ' the next older version instead of stopping.
                    Continue For
                End If
                Return viewer
            Else
                Trace.TraceInformation("EDrawings viewer version {0} not found.", v.Version)
            End If

        Next

        Trace.TraceError("Failed to create EDrawings viewer: no working version found.")
        Return Nothing

    End Function
End Class

''' <summary>
''' Links a version number to its interop type and resolves it through a registry key named after
''' the number, for example EModelView.EModelViewControl.25.
''' </summary>
Public Class EDrawingsVersion
    Private _version As Integer
    Private _viewerType As Type

    Friend Sub New(version As Integer, viewerType As Type)
        Me._version = version
        Me._viewerType = viewerType
    End Sub

    Public ReadOnly Property Version As Integer
        Get
            Return _version
        End Get
    End Property

    Public ReadOnly Property ViewerType As Type
        Get
            Return _viewerType
        End Get
    End Property

    ''' <summary>
    ''' Only checks that the key opens. Any exception, such as denied access, counts as absent.
    ''' </summary>
    Public ReadOnly Property Exists() As Boolean
        Get
            Dim instanceName As String = String.Format("EModelView.EModelViewControl.{0}", _version)

            Try
                Using versionKey = Registry.ClassesRoot.OpenSubKey(instanceName)
                    If versionKey Is Nothing Then Return False

                    Return True
                End Using
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property

    Public Function CreateViewer() As EDrawingsHost

        Dim rootKeyName As String = String.Format("EModelView.EModelViewControl.{0}", _version)

        Try
            Using rootKey = Registry.ClassesRoot.OpenSubKey(rootKeyName)
                If rootKey Is Nothing Then
                    Trace.TraceError("Failed to create EDrawings viewer for version {0}: registry key not found.", _version)

                    Return Nothing
                End If
                Using clsidKey = rootKey.OpenSubKey("CLSID")
                    If clsidKey Is Nothing Then
                        Trace.TraceError("Failed to create EDrawings viewer for version {0}: CLSID  not found.", _version)

                        Return Nothing
                    End If
                    ' The CLSID is the key's default (unnamed) value.
                    Dim clsid As String = clsidKey.GetValue("").ToString()
                    If String.IsNullOrEmpty(clsid) Then
                        Trace.TraceError("Failed to create EDrawings viewer for version {0}: CLSID value not found.", _version)

                        Return Nothing
                    End If
                    ' Drops the first and last characters, which in the usual registry form are
                    ' the braces around the GUID.
                    clsid = clsid.Substring(1, clsid.Length - 2)

                    Return New EDrawingsHost(clsid, _viewerType)

                End Using
            End Using
        Catch ex As Exception
            ' Any exception is turned into Nothing, the same result the factory treats as a cue to
            ' try the next older version.
            Trace.TraceError("Failed to create EDrawings viewer: {0}", ex.Message)

            Return Nothing
        End Try
    End Function
End Class

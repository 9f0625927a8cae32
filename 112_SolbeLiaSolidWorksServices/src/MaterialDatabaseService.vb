' Collects the material database file paths that SolidWorks reports and returns them as an array,
' swapping each path's letter case for the one found on disk where it can. Errors do not reach the
' caller. An error on one path keeps that path as reported, and an error outside the loop returns
' whatever was collected up to that point.
Imports SolbeLia.Interfaces
Imports SolidWorks.Interop.sldworks

<CLSCompliant(False)>
Public Class MaterialDatabaseService
    Private _solidWorks As SldWorks

    Public Sub New(ByVal solidWorks As SldWorks)
        _solidWorks = solidWorks
    End Sub

    Public Function GetMaterialDatabasePaths() As String()
        Dim databasePaths = New List(Of String)()
        Try
            ' A Nothing result skips the loop, so the method returns an empty array.
            Dim paths = CType(_solidWorks.GetMaterialDatabases(), Array)
            If Not paths Is Nothing Then

                For Each pathObj In paths

                    Dim path As String = CStr(pathObj)

                    'Try to fetch the correct case for the file path (default back to the provided path if this fails for some reason)
                    Dim expectedPath As String = path
                    Try
                        Dim filename As String = IO.Path.GetFileName(path)
                        Dim directory As String = IO.Path.GetDirectoryName(path)
                        ' The file name serves as the search pattern inside its own folder, so a
                        ' match comes back with the casing stored on disk. With no match, the path
                        ' is kept as SolidWorks reported it.
                        Dim filenames As String() = IO.Directory.GetFiles(directory, filename)
                        If filenames.Count > 0 Then
                            expectedPath = filenames(0)
                        End If

                    Catch exPath As Exception
                        Trace.WriteLine("Could not resolve material database filename casing. Using default path.")
                        expectedPath = path
                    End Try

                    databasePaths.Add(expectedPath)

                Next
            End If

        Catch ex As Exception
            ' Paths added before the failure are still returned by the line below.
            Trace.WriteLine("Exception while reading material database paths to resources")
        End Try
        Return databasePaths.ToArray()
    End Function
End Class

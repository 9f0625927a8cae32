Imports Xunit

' The tests share the current user's registry and the RLM library: one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A licence directory in a folder of its own under the temp folder; the folder goes at the end.
''' The licence code builds some paths with a backslash, which on Linux names a file beside the
''' directory: it stays inside the folder.
''' </summary>
Friend NotInheritable Class TempLicenseDirectory
    Implements IDisposable

    Public ReadOnly Root As String = IO.Path.Combine(IO.Path.GetTempPath(), "licensing-tests-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Path As String = IO.Path.Combine(Root, "licenses")

    Public Sub New()
        IO.Directory.CreateDirectory(Path)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.Directory.Delete(Root, True)
    End Sub
End Class

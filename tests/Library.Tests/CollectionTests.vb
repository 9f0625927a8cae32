Imports System.IO
Imports SolbeLia.Library
Imports Xunit

Public Class CollectionTests

    <Fact>
    Public Sub SortPlacesRepeatedItemsInOrder()
        Dim numbers As New SortableObservableCollection(Of Integer)
        For Each n In {2, 1, 2, 1}
            numbers.Add(n)
        Next

        numbers.Sort(Function(n) n)

        Assert.Equal(New Integer() {1, 1, 2, 2}, numbers.ToArray())
    End Sub

    <Fact>
    Public Sub RecentFilesLongerThanTheMaximumKeepTheNewest()
        Dim folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName
        Dim files = {"new.sldprt", "older.sldprt", "oldest.sldprt"}.Select(Function(f) Path.Combine(folder, f)).ToArray()
        For Each f In files
            File.WriteAllText(f, "")
        Next

        Dim recent As New FileInfoStack(String.Join(";", files), 2)

        Assert.Equal(files(0) & ";" & files(1), recent.ToString())
        Directory.Delete(folder, True)
    End Sub

End Class

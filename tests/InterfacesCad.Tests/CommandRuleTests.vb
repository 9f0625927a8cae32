Imports System.IO
Imports SolbeLia.Interfaces.Cad
Imports Xunit

Public Class CommandRuleTests

    <Fact>
    Public Sub ObjectNameListsSetArgumentsOrderedByName()
        Dim login As New PdmLoginCommand With {.Vault = "PDM", .UserName = "admin", .Password = "", .StopOnError = True}
        Assert.Equal("StopOnError=True;UserName=admin;Vault=PDM", login.ObjectName)
    End Sub

    <Fact>
    Public Sub ToAbsolutePathResolvesDotSegments()
        Dim separator As String = Path.DirectorySeparatorChar
        Dim given As String = String.Join(separator, {"", "Vault", "Proj", "..", ".", "a.sldprt"})
        Assert.Equal(String.Join(separator, {"", "Vault", "a.sldprt"}), DocumentPrefixCommand.ToAbsolutePath(given))
        Assert.Throws(Of InvalidOperationException)(Function() DocumentPrefixCommand.ToAbsolutePath(".."))
    End Sub

End Class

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

    ''' <summary>
    ''' A job's default check-in flags replace the flags a step's row gave, as any other default replaces its property.
    ''' </summary>
    <Fact>
    Public Sub DefaultCheckInFlagsReplaceTheStepsFlags()
        Dim engine As New Engine()
        engine.CreateCommand(New SetDefaultValueCommand With {.CommandTypeName = "PdmCheckInFileCommand", .PropertyName = "Flags", .PropertyValue = "KeepLocked"}).Execute(Nothing)
        Dim kept As New PdmCheckInFileCommand With {.Flags = PdmCheckInFileFlags.KeepLocked}
        Dim removed As New PdmCheckInFileCommand With {.Flags = PdmCheckInFileFlags.RemoveLocalCopy}

        engine.ApplyDefaultValues(kept)
        engine.ApplyDefaultValues(removed)

        Assert.Equal(PdmCheckInFileFlags.KeepLocked, kept.Flags)
        Assert.Equal(PdmCheckInFileFlags.KeepLocked, removed.Flags)
    End Sub

    Private Class Engine
        Inherits CommandEngineBase
        Public Overrides ReadOnly Property DocumentContextService As IDocumentContextService
        Public Overrides Function RunTasks(token As Threading.CancellationToken) As Threading.Tasks.Task()
            Return {}
        End Function
    End Class

End Class

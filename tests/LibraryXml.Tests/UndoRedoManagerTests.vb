Imports System.IO
Imports System.Xml
Imports SolbeLia.Library.Xml
Imports Xunit

Public Class UndoRedoManagerTests

    <Fact>
    Public Sub UndoAndRedoReplayElementEdits()
        Dim ns As XNamespace = SampleDocument.CurrentNamespace
        Dim document As New SampleDocument
        document.Load(XmlReader.Create(New StringReader("<Sample xmlns=""" & ns.NamespaceName & """><Item Name=""a""/><Item Name=""b""/></Sample>")))
        Dim manager As New UndoRedoManager(document)
        Dim root As XElement = document.Document.Root
        Dim names As Func(Of String) = Function() String.Join(",", root.Elements().Select(Function(e) e.@Name))

        root.Add(New XElement(ns + "Item", New XAttribute("Name", "c")))
        root.Elements().First().Remove()
        Assert.Equal("b,c", names())

        manager.Undo()
        Assert.Equal("a,b,c", names())
        manager.Undo()
        Assert.Equal("a,b", names())
        Assert.False(manager.CanUndo)

        manager.Redo()
        manager.Redo()
        Assert.Equal("b,c", names())
        Assert.False(manager.CanRedo)
    End Sub

End Class

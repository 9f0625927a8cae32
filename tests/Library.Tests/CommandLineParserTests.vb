Imports SolbeLia.Library.Better
Imports Xunit

Public Class CommandLineParserTests

    <Fact>
    Public Sub ParsesSwitchesValuesAndDictionaries()
        Dim parser As New CommandLineParser()
        parser.Commands.Add("o", "Output")
        parser.Parse({"stray", "-o", "first.txt", "-v", "-o", "out.txt", "-d:dict", "a=1;b=2", "-q"})

        Assert.Equal("out.txt", parser.Result("Output").Value)
        Assert.Equal(String.Empty, parser.Result("v").Value)
        Assert.Equal(String.Empty, parser.Result("q").Value)
        Assert.Null(parser.Result("stray"))
        Dim dict = DirectCast(parser.Result("d").TypedValue, Dictionary(Of String, String))
        Assert.Equal("2", dict("b"))
    End Sub

    <Fact>
    Public Sub MalformedCommandLineIsRejected()
        Dim parser As New CommandLineParser()
        Assert.Throws(Of ArgumentNullException)(Sub() parser.Parse(Nothing))

        parser.Parse({"-n", "twelve", "-x:a:b", "1"})
        Assert.Throws(Of FormatException)(Sub() parser.Result.ValueAs(Of Integer)("n"))
        ' More than one colon keeps the whole text as the switch name.
        Assert.Equal("1", parser.Result("x:a:b").Value)
    End Sub

    <Fact>
    Public Sub SimpleParserMapsSwitchNamesAndDropsStrayValues()
        Dim parser As New SolbeLia.Library.CommandLineParser()
        parser.Commands.Add("o", "Output")
        parser.Parse({"-v", "-o", "out.txt", "stray"})

        Assert.Equal("out.txt", parser.Result("Output"))
        Assert.Equal(True.ToString(), parser.Result("v"))
        Assert.Equal(2, parser.Result.Count)
    End Sub

End Class

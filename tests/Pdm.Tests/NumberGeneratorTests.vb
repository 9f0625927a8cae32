Imports SolbeLia.NumberGenerator
Imports SolbeLia.NumberGenerator.Exceptions

''' <summary>
''' 084, the number generators.
''' </summary>
Public Class NumberGeneratorTests

    Private Shared ReadOnly CounterNamespace As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/XmlNumberGenerator.1.1.0.xsd"

    ''' <summary>
    ''' A profile's XML generator, its counter file relative to the default folder: the next number and
    ''' then two at once, formatted by the file's prefix and digits and counted on in the file.
    ''' </summary>
    <Fact>
    Public Sub XmlCounterFileGivesTheNextNumberAndSeveral()
        Dim folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "ng-" & Guid.NewGuid().ToString("N"))).FullName
        Try
            Dim counterFile = Path.Combine(folder, "counter.xml")
            Call New XElement(CounterNamespace + "Counter", New XAttribute("CurrentValue", 7), New XAttribute("Increment", 1),
                              New XAttribute("Digits", 4), New XAttribute("Prefix", "D-")).Save(counterFile)
            Dim generators = NumberGeneratorFactory.CreateGenerators(<NumberGenerators><XmlNumberGenerator Id="Drawings" FileName="counter.xml"/></NumberGenerators>, folder)

            Assert.Equal("D-0008", generators("Drawings").GetNextNumber())
            Assert.Equal({"D-0009", "D-0010"}, generators("Drawings").GetNumbers(2))
            Assert.Equal("10", XDocument.Load(counterFile).Root.@CurrentValue)
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

    ''' <summary>
    ''' A request for more numbers than the counter has left fails, and the counter keeps its value.
    ''' </summary>
    <Fact>
    Public Sub XmlCounterThatRunsOutRaisesAndKeepsItsValue()
        Dim counterFile = Path.GetTempFileName()
        Try
            Call New XElement(CounterNamespace + "Counter", New XAttribute("CurrentValue", 9), New XAttribute("UpperBound", 10)).Save(counterFile)
            Dim generator As New XmlNumberGenerator(New FileInfo(counterFile), Nothing, Path.GetTempPath())

            Assert.Throws(Of UpperBoundException)(Function() generator.GetNumbers(2))
            Assert.Equal("9", XDocument.Load(counterFile).Root.@CurrentValue)
        Finally
            IO.File.Delete(counterFile)
        End Try
    End Sub

    ''' <summary>
    ''' An external program prints the numbers, one a line: it is told how many through "{0}" and its
    ''' integers are formatted by NumberFormat.
    ''' </summary>
    <Fact>
    Public Sub ExecutablePrintsTheNumbers()
        Dim script = Path.GetTempFileName()
        Try
            IO.File.WriteAllText(script, "i=0; while [ $i -lt $1 ]; do i=$((i+1)); echo $((100+i)); done" & vbLf)
            Dim generator As New ExecutableNumberGenerator("/bin/sh", script & " {0}", Path.GetTempPath()) With {
                .NumberFormat = New NumberFormat With {.Prefix = "EX-", .NumberOfDigits = 4}}

            Assert.Equal("EX-0101", generator.GetNextNumber())
            Assert.Equal({"EX-0101", "EX-0102", "EX-0103"}, generator.GetNumbers(3))
        Finally
            IO.File.Delete(script)
        End Try
    End Sub

    ''' <summary>
    ''' A program that prints more than the pipe holds still gives its first numbers and ends.
    ''' </summary>
    <Fact>
    Public Sub ExecutableWithLongOutputDoesNotHang()
        Dim script = Path.GetTempFileName()
        Try
            IO.File.WriteAllText(script, "seq 1 100000" & vbLf)
            Dim generator As New ExecutableNumberGenerator("/bin/sh", script & " {0}", Path.GetTempPath())

            Dim numbers = Threading.Tasks.Task.Run(Function() generator.GetNumbers(2))
            Assert.True(numbers.Wait(20000))
            Assert.Equal({"1", "2"}, numbers.Result)
        Finally
            IO.File.Delete(script)
        End Try
    End Sub

    ''' <summary>
    ''' The vault's serial number generator, through a vault connection made from the profile's XML.
    ''' </summary>
    <Fact>
    Public Sub EpdmSerialNumberGivesTheNextNumbers()
        Using vault As New TestVault()
            Dim generator As New EpdmNumberGenerator("Plain", <Vault VaultName=<%= TestVault.Name %> AutoLogin="true"/>) With {
                .NumberFormat = New NumberFormat With {.Prefix = "E-", .NumberOfDigits = 3}}

            Assert.Equal("E-007", generator.GetNextNumber())
            Assert.Equal({"E-008", "E-009"}, generator.GetNumbers(2))
        End Using
    End Sub

    ''' <summary>
    ''' The SQL counter with no server to answer, and the Jet counter with no workbook, fail with their
    ''' errors.
    ''' </summary>
    <Fact>
    Public Sub SqlAndJetCountersFailWithoutTheirStore()
        Dim sql = NumberGeneratorFactory.CreateGenerator(<SqlNumberGenerator ConnectionString="Data Source=127.0.0.1,1;Initial Catalog=ObveVik;User ID=sa;Password=none;Connect Timeout=2" CounterName="Drawings"/>, Nothing)
        Dim jet = NumberGeneratorFactory.CreateGenerator(<LegacyNumberGenerator FileName="Drawing Numbers.xls"/>, Path.GetTempPath())

        Assert.ThrowsAny(Of Data.Common.DbException)(Function() sql.GetNextNumber())
        Assert.Throws(Of SolbeLia.NumberGenerator.FileNotFoundException)(Function() jet.GetNextNumber())
    End Sub

End Class

Imports SolbeLia.Interfaces
Imports ParameterValue = SolbeLia.Interfaces.Cad.ParameterValue
Imports SolbeLia.Interfaces.Scripting
Imports SolbeLia.Scripting
Imports Xunit

Public Class ScriptHostTests

    Private Const CSharpScript As String =
        "public class Script : SolbeLia.Scripting.ScriptBase {" & vbLf &
        "  public Script(SolbeLia.Interfaces.Scripting.ObjectReferenceCollection r) : base(r) {}" & vbLf &
        "  public string Join(string a, string b) { return a + ""-"" + b; }" & vbLf &
        "  public string Shout(string a) { return a.ToUpper() + ""!""; }" & vbLf &
        "  int _count; public int Next() { return ++_count; }" & vbLf &
        "}"

    Private Const VBScript As String =
        "Public Class Script" & vbLf &
        "  Inherits SolbeLia.Scripting.ScriptBase" & vbLf &
        "  Public Sub New(r As SolbeLia.Interfaces.Scripting.ObjectReferenceCollection)" & vbLf &
        "    MyBase.New(r)" & vbLf &
        "  End Sub" & vbLf &
        "  Public Function Join(a As String, b As String) As String" & vbLf &
        "    Return a & ""-"" & b" & vbLf &
        "  End Function" & vbLf &
        "End Class"

    ''' <summary>A script host definition as the profile holds it.</summary>
    Private Shared Function Definition(language As String, code As String) As XElement
        Dim ns As XNamespace = "http://www.solbelia.com/Schemas/Scripting/ScriptHost.1.1.0.xsd"
        Return New XElement(ns + "ScriptHost",
                            New XAttribute("Language", language),
                            New XElement(ns + "AssemblyReferences",
                                         New XElement(ns + "AssemblyReference",
                                                      New XAttribute("AssemblyName", GetType(ObjectReferenceCollection).Assembly.FullName))),
                            New XElement(ns + "Code", code))
    End Function

    Private Shared Function CreateHost(language As String, code As String) As ScriptHost
        Return CType(ScriptHostFactory.CreateScriptHost(Definition(language, code), Nothing), ScriptHost)
    End Function

    <Fact>
    Public Sub CSharpScriptCompilesAndItsMethodIsCalledWithArguments()
        Dim host = CreateHost("C#", CSharpScript)

        Assert.True(host.Compile())
        Assert.Equal("x-y", host.Implementation.Invoke("Join", New Object() {"x", "y"}))

        Dim invoker As New ScriptInvoker With {.Implementation = host.Implementation, .MethodName = "Shout", .Parameter = "x", .Mode = ScriptInvocationMode.Background}
        Assert.Equal("X!", invoker.InvokeScript().EvaluatedValue)
    End Sub

    <Fact>
    Public Sub VBScriptCompilesThroughTheVbncOnThePathAndItsMethodIsCalled()
        ' Mono's VB CodeDom provider runs vbnc from PATH; the stand-in (stubs/EpdmHost/vbnc) is copied beside the tests.
        Environment.SetEnvironmentVariable("PATH", AppDomain.CurrentDomain.BaseDirectory & IO.Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        Dim host = CreateHost("VB", VBScript)

        Assert.True(host.Compile())
        Assert.Equal("x-y", host.Implementation.Invoke("Join", New Object() {"x", "y"}))
    End Sub

    <Fact>
    Public Sub ScriptWithSyntaxErrorReturnsItsCompileErrors()
        Dim host = CreateHost("C#", CSharpScript.Replace("return a", "retrun a"))

        Assert.False(host.Compile())
        Assert.NotEmpty(host.CompileErrors)
        Assert.Equal(3, host.CompileErrors(0).LineNumber)

        Dim invoker As New ScriptInvoker With {.Implementation = host.Implementation, .MethodName = "Join", .Mode = ScriptInvocationMode.Background}
        Assert.Equal(ParameterValue.Empty, invoker.InvokeScript())
    End Sub

    <Fact>
    Public Sub ForEachSelectionRunsTheScriptOncePerItemAndWritesItsResult()
        Dim host = CreateHost("C#", CSharpScript)
        host.Compile()
        Dim bracket As New FakeSelection("bracket.sldprt"), plate As New FakeSelection("plate.sldprt")
        Dim proxy As New FakeProxy With {.Selections = New SelectionCollection From {bracket, plate, bracket}}

        Dim invoker As New ScriptInvoker With {.Implementation = host.Implementation, .MethodName = "Next", .ParameterPath = "Number",
                                               .Mode = ScriptInvocationMode.ForEachSelection, .SelectedItemProxy = proxy}
        invoker.InvokeScript()

        Assert.Equal(1, bracket.ParameterValue("Number").EvaluatedValue)
        Assert.Equal(2, plate.ParameterValue("Number").EvaluatedValue)
    End Sub

    <Fact>
    Public Sub CallingAMethodTheScriptLacksIsAnInvocationError()
        Dim host = CreateHost("C#", CSharpScript)
        host.Compile()

        Dim ex = Assert.Throws(Of ScriptInvocationException)(Function() host.Implementation.Invoke("Split", New Object() {"x"}))
        Assert.Contains("method not found", ex.Message)
    End Sub

    <Fact>
    Public Sub VBScriptIsRefusedOnA64BitProcess()
        Assert.True(Environment.Is64BitProcess)

        Dim host = CreateHost("VBScript", "Function F(a)" & vbLf & "F = a" & vbLf & "End Function")

        Assert.Throws(Of WScriptNotSupportedOn64bitOSException)(Function() host.Compile())
    End Sub

    <Fact>
    Public Sub ScriptControlRefusesToRunScript()
        Dim implementation As IScriptHostImplementation = New WScriptScriptHostImplementation()
        implementation.Language = "JScript"
        implementation.Script = "function f(a) { return a; }"

        Dim ex = Assert.Throws(Of ScriptCompilationException)(Function() implementation.Compile())
        Assert.False(implementation.IsCompiled)
        Assert.Equal(ex.InnerException.Message, implementation.CompileErrors(0).Description)
    End Sub

End Class

Imports SolbeLia.ObveVik
Imports Xunit

Public Class ExpressionTests

    Private Shared Function LoadFormatVariable() As FormatVariableTypeSection
        Dim app = ProfileTests.CreateApplication()
        app.ActivateProfile(ProfileTests.DataFile("Expressions.cwpx"), False, False)
        Return app.Profile.Root.FindChildren(Of FormatVariableTypeSection)().Single()
    End Function

    <Fact>
    Public Sub Compile_EvaluatesTheProfilesExpressionOverTheVariables()
        Dim format = LoadFormatVariable()
        Dim values As New Hashtable From {{"Length", "2.5"}, {"Width", 4}}

        Assert.Equal(10.0, format.Compile("length * WIDTH", True)(values))
        Assert.Equal("long", format.Compile("IIf(Length > 2, ""long"", ""short"")", True)(values))
    End Sub

    <Fact>
    Public Sub Compile_ReadsOnlyTheVariablesTheExpressionUses()
        Dim format = LoadFormatVariable()
        Dim types = format.RootSection.Variables.AllVariables.ToDictionary(Function(v) v.EquationVariableName, Function(v) v.DataType)
        Dim dummy As New ExpressionDummyDictionary(types)

        format.Compile("Width * 2", True).Invoke(dummy)

        Assert.Equal({"Width"}, dummy.AllAccessedKeys)
    End Sub

    <Fact>
    Public Sub Compile_AnInvalidExpressionThrowsOnlyWhenForced()
        Dim format = LoadFormatVariable()

        Assert.ThrowsAny(Of Exception)(Function() format.Compile("Length *", True))
        Dim message = format.Compile("Length *", False)(New Hashtable())
        Assert.False(String.IsNullOrEmpty(CStr(message)))
    End Sub

End Class

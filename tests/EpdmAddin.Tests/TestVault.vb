Imports System.IO
Imports Microsoft.Win32
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One stand-in vault view for all tests (EPDM_VIEWS points at it) with a workflow and two files, and the add-in
''' class generated once for its profile, as the administrator adds it to the vault.
''' </summary>
Friend Module TestVault

    Public Const VaultName As String = "Vault"
    Public Const ServicePort As Integer = 8733

    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "EpdmAddin.Tests." & Guid.NewGuid().ToString("N"))
    Public ReadOnly View As String = Path.Combine(Root, "view")
    Public ReadOnly ProfilePath As String = Path.Combine(View, "Profiles", "profile.xml")
    Public ReadOnly PartPath As String = Path.Combine(View, "Parts", "a.sldprt")
    Public ReadOnly AddInFolder As String = Path.Combine(Root, "addin")

    Private ReadOnly _generated As New Lazy(Of CodeDom.Compiler.CompilerResults)(AddressOf Generate)

    Sub New()
        Directory.CreateDirectory(Path.Combine(View, ".epdm"))
        Directory.CreateDirectory(Path.GetDirectoryName(ProfilePath))
        Directory.CreateDirectory(Path.GetDirectoryName(PartPath))
        Directory.CreateDirectory(AddInFolder)
        File.WriteAllText(ProfilePath, "<Profile/>")
        File.WriteAllText(PartPath, "part")
        File.WriteAllText(Path.Combine(View, ".epdm", "vault.xml"),
            "<Vault nextId=""200"">" &
            "<User id=""2"" name=""admin"" password="""" autoLogin=""true""/>" &
            "<Workflow id=""10"" name=""Flow""><State id=""11"" name=""Work""/><State id=""12"" name=""Released""/><Transition id=""13"" name=""Release"" from=""11"" to=""12""/></Workflow>" &
            "<Folder id=""1"" path=""""/><Folder id=""3"" path=""Profiles""/><Folder id=""4"" path=""Parts""/>" &
            "<File id=""20"" name=""profile.xml"" folder=""3"" state=""11"" localVersion=""1""><Version no=""1"" date=""2024-01-01T00:00:00"" comment="""" user=""2""/></File>" &
            "<File id=""21"" name=""a.sldprt"" folder=""4"" state=""11"" localVersion=""1""><Version no=""1"" date=""2024-01-01T00:00:00"" comment="""" user=""2""/></File>" &
            "</Vault>")
        Dim views = Path.Combine(Root, "views.xml")
        File.WriteAllText(views, String.Format("<Views><View vaultName=""{0}"" vaultId=""{{6B0B4A1E-7C2D-4F7A-9B1E-2D3C4B5A6978}}"" viewId=""{{0C1D2E3F-4A5B-4C6D-8E7F-9A0B1C2D3E4F}}"" path=""{1}""/></Views>", VaultName, View))
        Environment.SetEnvironmentVariable("EPDM_VIEWS", views)
        ' Mono's VBCodeProvider runs vbnc, whose stand-in comes with the runner.
        Dim bin = AppDomain.CurrentDomain.BaseDirectory
        Process.Start(New ProcessStartInfo("chmod", "+x """ & Path.Combine(bin, "vbnc") & """") With {.UseShellExecute = False}).WaitForExit()
        Environment.SetEnvironmentVariable("PATH", bin & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
    End Sub

    ''' <summary>AddinBase.GenerateAddIn's result for the vault's profile (class VaultAddIn).</summary>
    Public ReadOnly Property Generated As CodeDom.Compiler.CompilerResults
        Get
            Return _generated.Value
        End Get
    End Property

    Private Function Generate() As CodeDom.Compiler.CompilerResults
        Return SolbeLia.SolidWorks.EpdmAddin.AddinBase.GenerateAddIn(ProfilePath, AddInFolder, ServicePort, "3F2504E0-4F89-41D3-9A0C-0305E82C3301", "VaultAddIn")
    End Function

    ''' <summary>The add-in's service settings on this workstation (HKCU), as its installer writes them.</summary>
    Public Sub SetServiceSettings(ParamArray values As String())
        Using key = Registry.CurrentUser.CreateSubKey(SolbeLia.SolidWorks.EpdmAddin.RegistryHelper.SERVICE_SUB_KEY_NAME)
            For i = 0 To values.Length - 1 Step 2
                key.SetValue(values(i), values(i + 1))
            Next
        End Using
    End Sub

End Module

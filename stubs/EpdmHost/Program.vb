' Starts the runner (see VaultHost.vb):
'   EpdmHost.exe [--host-version M.m] <vault> <add-in dll> [menu <id> [file] | state <file> <transition> |
'                card <file> <command string> | task <file>] ...
'     logs in to the vault view, loads the add-in (refused: exit code 2) and sends each click in turn; a click that
'     fails is reported and the next one follows, as the vault's Explorer does.
'   EpdmHost.exe generate <profile> <service port> <target folder> [class name]
'     the administrator's step before: AddinBase.GenerateAddIn writes the add-in class for the profile's vault.
Imports EPDM.Interop.epdm
Imports SolbeLia.SolidWorks.EpdmAddin

Module Program

    <STAThread>
    Function Main(args As String()) As Integer
        If args.Length >= 4 AndAlso args(0) = "generate" Then Return Generate(args)
        Dim rest As New Queue(Of String)(args)
        Dim hostVersion As New Version(30, 0)
        If rest.Count > 0 AndAlso rest.Peek() = "--host-version" Then
            rest.Dequeue()
            hostVersion = Version.Parse(rest.Dequeue())
        End If
        If rest.Count < 2 Then
            Console.Error.WriteLine("EpdmHost.exe [--host-version M.m] <vault> <add-in dll> [menu <id> [file] | state <file> <transition> | card <file> <command> | task <file>] ...")
            Console.Error.WriteLine("EpdmHost.exe generate <profile> <service port> <target folder> [class name]")
            Return 1
        End If
        Dim host As New VaultHost(rest.Dequeue(), hostVersion)
        Dim loaded As Boolean
        Try
            loaded = host.Load(VaultHost.CreateAddIn(rest.Dequeue()))
        Catch ex As Exception
            Console.Error.WriteLine("The add-in stopped while loading: {0}", ex.Message)
            Return 1
        End Try
        Console.WriteLine("Add-in {0} ({1}) version {2}, needs {3}.{4}", host.Info.mbsAddInName, host.Info.mbsCompany, host.Info.mlAddInVersion, host.Info.mlRequiredVersionMajor, host.Info.mlRequiredVersionMinor)
        If Not loaded Then
            Console.WriteLine("Refused: the host is version {0}.", hostVersion)
            Return 2
        End If
        For Each c In host.CmdMgr.Commands.Values
            Console.WriteLine("Command {0}: {1} (flags {2})", c.mlCmdID, c.mbsMenuString, c.mlEdmMenuFlags)
        Next
        For Each h In host.CmdMgr.Hooks
            Console.WriteLine("Hook {0}", h)
        Next
        While rest.Count > 0
            Dim action = rest.Dequeue()
            Try
                Select Case action
                    Case "menu"
                        Dim id = Integer.Parse(rest.Dequeue())
                        Dim file = If(rest.Count > 0 AndAlso Not IsAction(rest.Peek()), rest.Dequeue(), Nothing)
                        Report(action, host.Menu(id, file))
                    Case "state"
                        Dim file = rest.Dequeue()
                        Dim result = host.ChangeState(file, rest.Dequeue())
                        If result.HasValue Then Report(action, result.Value) Else Console.WriteLine("state: not hooked")
                    Case "card"
                        Dim file = rest.Dequeue()
                        Report(action, host.CardButton(file, rest.Dequeue()))
                    Case "task"
                        Dim task = host.RunTask(rest.Dequeue())
                        Console.WriteLine("task: {0} {1}", task.Status, task.StatusMessage)
                    Case Else
                        Console.Error.WriteLine("Unknown click: {0}", action)
                        Return 1
                End Select
            Catch ex As Exception
                Console.Error.WriteLine("{0} stopped: {1}", action, ex.Message)
            End Try
        End While
        Return 0
    End Function

    Private Function IsAction(word As String) As Boolean
        Return {"menu", "state", "card", "task"}.Contains(word)
    End Function

    Private Sub Report(action As String, cmd As EdmCmd)
        Console.WriteLine("{0}: {1}", action, If(cmd.mbCancel <> 0, "cancelled", "done"))
    End Sub

    Private Function Generate(args As String()) As Integer
        Dim className = If(args.Length > 4, args(4), "ObveVikAddIn")
        Dim results = AddinBase.GenerateAddIn(args(1), args(3), Integer.Parse(args(2)), Guid.NewGuid().ToString(), className)
        For Each e As CodeDom.Compiler.CompilerError In results.Errors
            Console.Error.WriteLine(e.ToString())
        Next
        If results.Errors.HasErrors Then Return 1
        Console.WriteLine(results.PathToAssembly)
        Return 0
    End Function

End Module

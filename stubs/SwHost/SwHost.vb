' Runner for the SolidWorks add-ins (011 ObveVik 6, 068 AutomateWorks 6, any SolbeLia.SolidWorks.AddIn subclass): plays
' SolidWorks' part and no more. It starts the SolidWorks stand-in (SolidWorks.Interop.sldworks.SldWorks), loads the
' add-in assembly by path and creates its add-in class as SolidWorks does, connects it with ConnectToSW, passes a
' user's clicks on to the callbacks the add-in registered (the enable method first, as SolidWorks asks it whether the
' command is enabled before it runs it) and lets the host go idle after each, then disconnects the add-in.
'   SwHost.exe <add-in assembly> [<add-in class>] [<command or callback> ...]
' A command is named by its callback ("TestAddIn_Export_Invoke", "OnContextMenuItemClicked(Export)") or its name in
' the menu ("TestAddIn.Export"). With no command given it lists the commands the add-in registered.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swpublished
Imports SolidWorksTools

Module SwHost

    ''' <summary>The cookie SolidWorks hands the add-in: the add-in's id in this session.</summary>
    Private Const Cookie As Integer = 1

    Private _addInFolder As String

    <STAThread>
    Function Main(args As String()) As Integer
        If args.Length = 0 Then
            Console.Error.WriteLine("SwHost.exe <add-in assembly> [<add-in class>] [<command or callback> ...]")
            Return 1
        End If

        ' The host is there before the add-in loads, so the add-in binds to this stand-in.
        Dim sw As New SldWorks() With {.Visible = True}

        Dim addInPath = Path.GetFullPath(args(0))
        If Not File.Exists(addInPath) Then
            Console.Error.WriteLine("Add-in assembly not found: {0}", addInPath)
            Return 1
        End If
        _addInFolder = Path.GetDirectoryName(addInPath)
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf FromAddInFolder
        Dim addInAssembly = Assembly.LoadFrom(addInPath)

        Dim commandNames = args.Skip(1).ToList()
        Dim addInType As Type = Nothing
        If commandNames.Count > 0 Then addInType = addInAssembly.GetType(commandNames(0), False)
        If addInType IsNot Nothing Then
            commandNames.RemoveAt(0)
            If Not GetType(ISwAddin).IsAssignableFrom(addInType) Then
                Console.Error.WriteLine("{0} is no add-in class (ISwAddin)", addInType.FullName)
                Return 1
            End If
        Else
            addInType = FindAddInType(addInAssembly)
            If addInType Is Nothing Then Return 1
        End If

        Console.WriteLine("Loading {0} ({1}) into SolidWorks {2}", addInType.FullName, addInPath, sw.RevisionNumber())
        Dim addIn = CType(Activator.CreateInstance(addInType), ISwAddin)
        sw.RegisterAddInObject(addInType.GUID.ToString(), addIn)
        Dim connected As Boolean
        Try
            connected = addIn.ConnectToSW(sw, Cookie)
        Catch ex As Exception
            Report("ConnectToSW", ex)
            Return 1
        End Try
        Console.WriteLine("ConnectToSW returned {0}", connected)
        If Not connected Then Return 1
        sw.RaiseIdle()

        Dim callbacks = sw.GetAddinCallbackObject(Cookie)
        Dim commands = sw.GetAddinCommands(Cookie)
        If callbacks Is Nothing Then
            Console.WriteLine("The add-in registered no callback object (SetAddinCallbackInfo2): its commands can't be called.")
        ElseIf commandNames.Count = 0 Then
            Console.WriteLine("Commands:")
            For Each item In commands
                Console.WriteLine("  {0} > {1}: {2}{3}", item.Item1, item.Item2, item.Item3, If(item.Item4 Is Nothing, "", ", enabled by " & item.Item4))
            Next
        Else
            For Each name In commandNames
                Click(sw, callbacks, commands, name)
            Next
        End If

        Try
            Console.WriteLine("DisconnectFromSW returned {0}", addIn.DisconnectFromSW())
        Catch ex As Exception
            Report("DisconnectFromSW", ex)
        End Try
        Return 0
    End Function

    ''' <summary>The one add-in class of the assembly: it implements ISwAddin and is registered for COM (SwAddin attribute or ComVisible).</summary>
    Private Function FindAddInType(addInAssembly As Assembly) As Type
        Dim types As Type()
        Try
            types = addInAssembly.GetTypes()
        Catch ex As ReflectionTypeLoadException
            types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
        End Try
        Dim candidates = types.Where(Function(t) t.IsClass AndAlso Not t.IsAbstract AndAlso GetType(ISwAddin).IsAssignableFrom(t) AndAlso
                                         (t.IsDefined(GetType(SwAddinAttribute), False) OrElse t.IsDefined(GetType(ComVisibleAttribute), False))).ToList()
        If candidates.Count = 1 Then Return candidates(0)
        If candidates.Count = 0 Then
            Console.Error.WriteLine("No add-in class (ISwAddin) in {0}", addInAssembly.Location)
        Else
            Console.Error.WriteLine("Several add-in classes in {0}, name one: {1}", addInAssembly.Location, String.Join(", ", candidates.Select(Function(t) t.FullName)))
        End If
        Return Nothing
    End Function

    ''' <summary>A click on a command: its enable method is asked first and a disabled command is not run.</summary>
    Private Sub Click(sw As SldWorks, callbacks As Object, commands As List(Of Tuple(Of String, String, String, String)), name As String)
        Dim command = If(commands.FirstOrDefault(Function(c) c.Item3 = name), commands.FirstOrDefault(Function(c) String.Equals(c.Item2, name, StringComparison.OrdinalIgnoreCase)))
        Dim callback = If(command Is Nothing, name, command.Item3)
        Try
            If command IsNot Nothing AndAlso Not String.IsNullOrEmpty(command.Item4) Then
                Dim state = RunCallback(callbacks, command.Item4)
                Console.WriteLine("{0} returned {1}", command.Item4, state)
                ' 1 and 3 are the enabled states (deselected or selected).
                If (CInt(state) And 1) = 0 Then
                    Console.WriteLine("{0} is disabled: not run", callback)
                    Return
                End If
            End If
            Dim result = RunCallback(callbacks, callback)
            Console.WriteLine("{0} returned {1}", callback, If(result, "(nothing)"))
        Catch ex As Exception
            Report(callback, ex)
        End Try
        sw.RaiseIdle()
    End Sub

    ''' <summary>Calls a callback by its name; "Name(text)" passes the text in the parentheses, as SolidWorks does.</summary>
    Private Function RunCallback(callbacks As Object, callback As String) As Object
        Dim methodName = callback
        Dim arguments As Object() = {}
        Dim open = callback.IndexOf("("c)
        If open > 0 AndAlso callback.EndsWith(")") Then
            methodName = callback.Substring(0, open)
            arguments = {callback.Substring(open + 1, callback.Length - open - 2)}
        End If
        Try
            Return CallByName(callbacks, methodName, CallType.Method, arguments)
        Catch ex As TargetInvocationException When ex.InnerException IsNot Nothing
            Throw ex.InnerException
        End Try
    End Function

    ''' <summary>Says what threw, and where the innermost exception stopped the add-in.</summary>
    Private Sub Report(what As String, ex As Exception)
        Console.WriteLine("{0} threw {1}: {2}", what, ex.GetType().FullName, ex.Message)
        Dim inner = ex.GetBaseException()
        If inner IsNot ex Then Console.WriteLine("  caused by {0}: {1}", inner.GetType().FullName, inner.Message)
        ' The late binder's, reflection's and the runner's own frames say nothing about the add-in.
        Dim frame = If(inner.StackTrace, "").Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(l) l.Trim()).
            FirstOrDefault(Function(l) Not {"at Microsoft.VisualBasic.CompilerServices.", "at System.Reflection.", "at System.RuntimeMethodHandle.", "at SwHost."}.Any(Function(p) l.StartsWith(p)))
        If frame IsNot Nothing Then Console.WriteLine("  {0}", frame)
    End Sub

    ''' <summary>The add-in's own references lie beside it, as they do in its installation folder.</summary>
    Private Function FromAddInFolder(sender As Object, e As ResolveEventArgs) As Assembly
        Dim name = New AssemblyName(e.Name).Name
        For Each extension In {".dll", ".exe"}
            Dim candidate = Path.Combine(_addInFolder, name & extension)
            If File.Exists(candidate) Then Return Assembly.LoadFrom(candidate)
        Next
        Return Nothing
    End Function

End Module

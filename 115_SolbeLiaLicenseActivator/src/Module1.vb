' Console entry point that registers the recognized switches, parses the arguments, copies each
' switch value into an Activator, then either activates with a key or releases with a release
' code. The exit code shows where a run stopped: 1 for no arguments or a parse error, 2 for a
' missing or malformed value, 3 for a failed activation or release, and 0 otherwise.
Imports SolbeLia.Library

Module Module1

    ''' <summary>
    ''' Shared between Main and GetValue, so Main must create and parse it before any GetValue call.
    ''' </summary>
    Private _parser As Better.CommandLineParser

    'Sample calls:
    'LicenseActivator.exe /a [key] -h [hostid] -pa [productabbreviation] -lt "Permanent"
    'LicenseActivator.exe /r [releasecode] -h [hostid] -pa [productabbreviation] -lt "Permanent"
    Sub Main(args As String())
        _parser = New Better.CommandLineParser
        With _parser
            'Create command table that specifies all valid commands.
            .Commands.Add("a", "activate")
            .Commands.Add("r", "release")
            .Commands.Add("h", "hostid")            'IMPORTANT
            .Commands.Add("s", "server")            'IMPORTANT
            .Commands.Add("d", "directory")         'IMPORTANT
            .Commands.Add("v", "version")           'IMPORTANT
            .Commands.Add("t", "timeout")           'IMPORTANT
            .Commands.Add("f", "filename")
            .Commands.Add("pn", "productname")      'For informational purposes only.
            .Commands.Add("pa", "productabbreviation")      'IMPORTANT
            .Commands.Add("lt", "licensetype")      'IMPORTANT

            'Display useage information
            If args.Count = 0 Then
                Console.WriteLine("usage:")
                For Each c In .Commands
                    If c.Abbreviation = "a" Or c.Abbreviation = "r" Then
                        Console.WriteLine($"-{c.Abbreviation} [key] ({c.Name})")
                    Else
                        Console.WriteLine($"-{c.Abbreviation} ({c.Name})")
                    End If
                Next
                Environment.Exit(1)
            End If

            Try
                .Parse(args)
            Catch ex As Exception
                Console.WriteLine(ex.Message)
                Environment.Exit(1)
            End Try

        End With

        Dim _a As New Activator
        Dim key As String = String.Empty
        Dim releaseCode As String = String.Empty
        Try
            ' Only a and r may be blank. Every other switch, including pn, makes GetValue throw
            ' when it is missing, and the run ends with exit code 2.
            key = GetValue("a", True)
            releaseCode = GetValue("r", True)
            _a.HostId = GetValue("h", False)
            _a.Url = GetValue("s", False)
            _a.LicenseFileDirectoryName = GetValue("d", False)
            ' Version.Parse and Integer.Parse also throw on text they cannot read, such as "abc"
            ' for the timeout, which again ends with exit code 2.
            _a.Version = Version.Parse(GetValue("v", False))
            _a.Timeout = Integer.Parse(GetValue("t", False))
            _a.FileName = GetValue("f", False)
            _a.ProductName = GetValue("pn", False)
            _a.ProductAbbreviation = GetValue("pa", False)
            _a.LicenseType = GetValue("lt", False)
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Environment.Exit(2)
        End Try

        Try
            ' The key is checked first, so if both switches are given only Activate runs. If
            ' neither is given, nothing runs and the exit code is still 0.
            If String.IsNullOrWhiteSpace(key) = False Then
                _a.Activate(key)
                Console.WriteLine("Activation successful.")
            ElseIf String.IsNullOrWhiteSpace(releaseCode) = False Then
                _a.Release(releaseCode)
                Console.WriteLine("Release successful.")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Environment.Exit(3)
        End Try

        Environment.Exit(0)
    End Sub

    ''' <summary>
    ''' Looks up the parsed command by its abbreviation. A whitespace-only value counts as missing,
    ''' and the error message uses the long name, such as "hostid".
    ''' </summary>
    Private Function GetValue(c As String, Optional canBeNull As Boolean = False) As String
        Dim cmd As Better.Command = _parser.Commands(c)
        Dim result As String = cmd.Value
        If canBeNull = False And String.IsNullOrWhiteSpace(result) Then Throw New ApplicationException($"Value for parameter '{cmd.Name}' not specified.")
        Return result
    End Function
End Module

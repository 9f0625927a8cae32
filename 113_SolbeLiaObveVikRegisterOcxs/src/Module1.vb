' Copies each .ocx file from an "ocx" folder in the current directory into the system folder,
' unless a file of that name is already there, then registers it silently with the system folder's
' RegSvr32.exe. Main returns 0 when Register finishes and 1 when it throws, printing the message.
' Non-zero RegSvr32 exit codes and timeouts are only printed, so the loop goes on to the next
' file.
Imports System.IO

Module Module1
    Public Function Main() As Int32
        Try
            Register()
            Return 0
        Catch ex As Exception
            Console.WriteLine("Error occured while registering ocxs:")
            Console.WriteLine(ex.Message)
            Return 1
        End Try
    End Function


    Public Sub Register()
        Dim sysDirInfo As DirectoryInfo
        Dim regSvr32FileInfo As FileInfo
        Dim sysDir As String = System.Environment.GetFolderPath(Environment.SpecialFolder.System)
        sysDirInfo = New DirectoryInfo(sysDir)
        regSvr32FileInfo = New FileInfo(sysDir & System.IO.Path.DirectorySeparatorChar & "RegSvr32.exe")

        If regSvr32FileInfo.Exists Then
            Console.WriteLine("Current directory: " & Environment.CurrentDirectory)
            ' The relative path is resolved against the current directory printed above.
            Dim ocxDirInfo As New DirectoryInfo("ocx")
            If Not ocxDirInfo.Exists Then
                Throw New Exception("Ocx directory not found!")
            Else
                Dim ocxFileInfoArray() As FileInfo
                ocxFileInfoArray = ocxDirInfo.GetFiles("*.ocx")

                Console.WriteLine(String.Format("Registering {0} ocx files...", ocxFileInfoArray.Count))


                For Each ocxFileInfo As FileInfo In ocxFileInfoArray
                    Dim sysFileInfo As FileInfo
                    ' The bare file name is used as the search pattern, so a match means the
                    ' system folder already has this file and the copy is skipped, keeping the
                    ' existing file.
                    sysFileInfo = sysDirInfo.GetFiles(ocxFileInfo.Name).FirstOrDefault()
                    If sysFileInfo Is Nothing Then
                        Console.WriteLine(String.Format("{0} not found in system directory, copying...", ocxFileInfo.Name))
                        ' CopyTo does not overwrite here; if it throws, Register stops, the
                        ' remaining files are not processed, and Main returns 1.
                        ocxFileInfo.CopyTo(sysDirInfo.FullName & System.IO.Path.DirectorySeparatorChar & ocxFileInfo.Name)
                    End If

                    Console.WriteLine(String.Format("Registering {0} with RegSvr32.exe...", ocxFileInfo.Name))
                    Dim startInfo As New System.Diagnostics.ProcessStartInfo(regSvr32FileInfo.FullName)
                    startInfo.WorkingDirectory = sysDir
                    ' Only the bare name is passed and the working directory is the system folder,
                    ' so RegSvr32 registers the system-folder copy; /s suppresses its dialogs.
                    startInfo.Arguments = String.Format("/s ""{0}""", ocxFileInfo.Name)
                    Using regSvr32Process As Process = Process.Start(startInfo)
                    ' Waits at most 10000 ms, that is 10 seconds, before treating the run as hung
                    ' and killing it.
                    If regSvr32Process.WaitForExit(10000) Then
                        If Not regSvr32Process.ExitCode = 0 Then
                            Console.WriteLine(String.Format("Running RegSvr32 returned error code {0}.", regSvr32Process.ExitCode))
                        Else
                            Console.WriteLine("Running RegSvr32 succeeded.")
                        End If
                    Else
                        Console.WriteLine("Timeout occured when running regsvre32.")
                        regSvr32Process.Kill()
                    End If
                    End Using
                Next
            End If
        Else
            Throw New Exception("Failed to register ocxs: unable to find RegSvr32.exe")
        End If
    End Sub

End Module

''' <summary>
''' Builds a script host from an XML configuration element and an optional base directory, and
''' returns it through the IScriptHost interface. It reads the Language and optional EnableDebug
''' attributes. It then adds one assembly reference per AssemblyReference entry and loads the script
''' either from the Code element's own text or from a file named by its FileName attribute. Relative
''' file names are resolved against the base directory. Any failure during parsing or loading is
''' traced and rethrown as a ScriptHostException that wraps the original exception.
''' </summary>
Public Class ScriptHostFactory
    Public Shared Function CreateScriptHost(
                                           source As XElement,
                                           defaultDirectoryName As String
                                           ) As Interfaces.Scripting.IScriptHost
        Library.Diagnostics.StructuredTraceSource.Instance.Enter()
        Library.Diagnostics.StructuredTraceSource.Instance.TraceInformation("Creating ScriptHost")
        Dim item = New ScriptHost
        Try
            ' A missing Language attribute yields Nothing here rather than an error.
            item.Language = source.@Language
            If Not String.IsNullOrEmpty(source.@EnableDebug) Then
                ' EnableDebug is passed ByRef, so a value that fails to parse, such as "yes", sets
                ' it to False, while "true" or "True" sets it to True.
                Boolean.TryParse(
                              source.@EnableDebug,
                              item.EnableDebug
                              )
            End If
            ' AssemblyReferences
            Dim assemblyReferences =
                From xReference In source.Elements(
                                                   XName.Get(
                                                             "AssemblyReferences",
                                                             "http://www.solbelia.com/Schemas/Scripting/ScriptHost.1.1.0.xsd"
                                                            )
                                                  ).First.Elements(
                                                                  XName.Get(
                                                                            "AssemblyReference",
                                                                            "http://www.solbelia.com/Schemas/Scripting/ScriptHost.1.1.0.xsd"
                                                                           )
                                                                 )
                Select New Interfaces.Scripting.AssemblyReference(
                                                                  xReference.@AssemblyName,
                                                                  xReference.@Location,
                                                                  defaultDirectoryName
                                                                 )
            ' The First call above has already run, so a missing AssemblyReferences element throws
            ' even if no references are needed. Each AssemblyReference object is built only as
            ' this loop enumerates the query.
            For Each assemblyReference In assemblyReferences
                item.AssemblyReferences.Add(assemblyReference)
            Next
            ' Code
            Dim codeSource = source.Elements(
                                              XName.Get(
                                                        "Code",
                                                        "http://www.solbelia.com/Schemas/Scripting/ScriptHost.1.1.0.xsd"
                                                       )
                                             ).First
            ' A Code element is required, because First throws without one. When FileName is
            ' absent or empty, the element's inner text is the script.
            If String.IsNullOrEmpty(codeSource.@FileName) Then
                item.Script = codeSource.Value
            Else
                Dim fileName = codeSource.@FileName
                ' Rooted paths are used unchanged. Only relative names need a valid default
                ' directory, and the checks below throw otherwise; those exceptions are wrapped by
                ' the Catch as well.
                If Not IO.Path.IsPathRooted(fileName) Then
                    If String.IsNullOrEmpty(defaultDirectoryName) Then
                        Throw New InvalidOperationException("Default directory is not defined!")
                    End If
                    If Not IO.Directory.Exists(defaultDirectoryName) Then
                        Throw New IO.DirectoryNotFoundException(
                                                                 String.Format(
                                                                                "Default directory is not defined or does not exist: {0}",
                                                                                defaultDirectoryName
                                                                               )
                                                               )
                    End If
                    ' A separator is appended when missing, so that "C:\Scripts" plus "a.vb"
                    ' becomes "C:\Scripts\a.vb" rather than "C:\Scriptsa.vb".
                    If Not defaultDirectoryName.EndsWith(CStr(IO.Path.DirectorySeparatorChar)) Then
                        defaultDirectoryName &= IO.Path.DirectorySeparatorChar
                    End If
                    fileName = String.Concat(
                                              defaultDirectoryName,
                                              fileName
                                             )
                End If
                ' The True argument lets the reader pick the encoding from a byte order mark,
                ' falling back to UTF-8.
                Using fileReader As New IO.StreamReader(
                                                        fileName,
                                                        True
                                                       )
                    item.Script = fileReader.ReadToEnd()
                End Using
            End If
        Catch ex As Exception
            Library.Diagnostics.StructuredTraceSource.Instance.TraceInformation(ex.Message)
            ' Every exception from the Try block, including the ones thrown deliberately above,
            ' reaches callers only as a ScriptHostException whose message is prefixed with "Error:
            ' " and whose inner exception is the original.
            Throw New Interfaces.Scripting.ScriptHostException(
                                                               String.Format(
                                                                             "Error: {0}",
                                                                             ex.Message
                                                                            ),
                                                               ex
                                                              )
        End Try
        ' This point is reached only when the whole configuration was read without an exception.
        Library.Diagnostics.StructuredTraceSource.Instance.TraceInformation("ScriptHost created successfully")
        Library.Diagnostics.StructuredTraceSource.Instance.Leave()
        Return item
    End Function

End Class

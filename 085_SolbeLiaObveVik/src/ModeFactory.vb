Imports System.IO
Imports System.Globalization
''' <summary>Create <see cref="Mode"/>s on the fly using this factory.</summary>
Public Class ModeFactory

    ''' <summary>Returns the GarneRia <see cref="Mode"/>s in the application
    ''' directory.</summary>
    Public Shared Function GetAvailableModes() As ModeCollection
        Trace.WriteLine("Determining available modes...")
        Trace.Indent()
        Dim availModes As New List(Of Mode)
        Try
            Dim dirInfo As New DirectoryInfo(Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location))
            Dim dll As FileInfo
            For Each dll In dirInfo.GetFiles("*.dll")
                Try
                    Trace.WriteLine("Loading assembly " & dll.FullName)
                    ' use the assembly's full name
                    ' otherwise we get the same instance
                    Dim asm = Reflection.Assembly.LoadFrom(dll.FullName)
                    Dim attbs() As Object = asm.GetCustomAttributes(GetType(ModeAssemblyAttribute), False)
                    If Not attbs Is Nothing AndAlso attbs.Length > 0 Then

                        ' parse the types in this asm and create the modes
                        For Each t In asm.GetTypes()
                            ' Passing False means the attribute must sit on the type itself;
                            ' one inherited from a base class does not count.
                            Dim modeAttbs() As Object = t.GetCustomAttributes(GetType(ModeAttribute), False)
                            If Not modeAttbs Is Nothing AndAlso modeAttbs.Count > 0 Then
                                Dim cons = t.GetConstructor(Type.EmptyTypes)
                                ' A type without a public parameterless constructor, or one
                                ' not deriving from Mode, throws here; the catch below then
                                ' skips the rest of that assembly but keeps the modes already
                                ' added.
                                Dim newMode = DirectCast(cons.Invoke(New Object() {}), Mode)
                                availModes.Add(newMode)
                            End If
                        Next
                    End If
                Catch ex As Exception
                    Trace.WriteLine(String.Format(CultureInfo.CurrentCulture, "Could not load assembly {0}: {1}", dll.Name, ex.Message))
                    ' this file is likely not to be something to pay attention to.
                End Try
            Next

        Catch ex As Exception
            Throw
        Finally
            ' This runs even when the directory listing fails, so the trace indent stays
            ' balanced.
            Trace.Unindent()
        End Try
        ' With no marked assemblies, the collection is empty rather than Nothing.
        Return New ModeCollection(availModes)
    End Function

End Class

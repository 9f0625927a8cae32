Imports SolbeLia.Interfaces.Application
Imports Microsoft.Win32
Imports System.IO
Imports System.Reflection

Namespace SolbeLia.Library.Application

    Partial Public Class ApplicationExtensionFactory

        ''' <summary>
        ''' The registry is read and assemblies are loaded only as the caller enumerates. An
        ''' extension loads only when its subkey has an IsEnabled DWORD equal to 1 and a DLL named
        ''' after the subkey exists in this assembly's directory.
        ''' </summary>
        Public Iterator Function CreateExtensions(ByVal _application As ApplicationBase) As IEnumerable(Of ApplicationExtension)

            'Open the sub registry key containing all extension keys.
            Using _extensionsKey As RegistryKey = Registry.CurrentUser.OpenSubKey(Me._extensionRegistryKey)

                ' A missing extensions key yields an empty sequence rather than failing.
                If _extensionsKey Is Nothing Then
                    Return
                End If

                'Reference each extension key.
                Dim _registeredExtensions() As String = _extensionsKey.GetSubKeyNames()

                'Extract current executing path of application.
                Dim _appDirectory As String = Path.GetDirectoryName(Me.GetType().Assembly.Location)

                'Loop through each registered extension.
                For Each _extension In _registeredExtensions

                    'Make a reference to the extension key.
                    Using _extensionKey As RegistryKey = _extensionsKey.OpenSubKey(_extension)

                        'Extract the enabled state value.
                        If _extensionKey.GetValueNames().Contains("IsEnabled") Then
                            ' A value of any other kind, such as the string "1", leaves the
                            ' extension disabled.
                            If _extensionKey.GetValueKind("IsEnabled") = RegistryValueKind.DWord Then
                                Dim _extensionState As Integer = CInt(_extensionKey.GetValue("IsEnabled", 0))
                                If Not _extensionState = 1 Then
                                    Continue For
                                End If
                            Else
                                Continue For
                            End If
                        Else
                            Continue For
                        End If

                        'Extract path to extension (named as the key in any case, as Windows finds it: Mono's
                        'registry keeps key names in lower case).
                        Dim _extensionFile As String = Directory.GetFiles(_appDirectory, "*.dll").FirstOrDefault(Function(f) String.Equals(Path.GetFileNameWithoutExtension(f), _extension, StringComparison.OrdinalIgnoreCase))
                        ' A missing DLL skips the extension without any message.
                        If _extensionFile Is Nothing Then
                            Continue For
                        End If

                        'Load assembly file.
                        Dim _extensionAssembly As Assembly = Assembly.LoadFile(_extensionFile)

                        'Make a reference to all available types in the assembly.
                        Dim _types As Type()
                        Try
                            _types = _extensionAssembly.GetTypes()
                        Catch ex As ReflectionTypeLoadException
                            ' Types over a framework the runtime lacks (WPF views under Mono) are skipped.
                            _types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
                        End Try
                        For Each _configType In _types

                            'Make a reference to the extension extension class.
                            ' Asked of the base classes only: the assembly's views don't load where WPF is missing (Mono).
                            If _configType.IsSubclassOf(GetType(ApplicationExtension)) Then

                                'Find the 1 parameter constructor.
                                Dim _constructorInfos = _configType.GetConstructors()
                                ' Every matching constructor yields its own instance, so a class
                                ' with two matching constructors is created twice.
                                For Each _constructorInfo In _constructorInfos

                                    'Check number and types of parameters.
                                    Dim _parameterInfos = _constructorInfo.GetParameters()
                                    ' Only constructors with exactly one parameter qualify.
                                    If _parameterInfos.Count <> 1 Then
                                        Continue For
                                    End If
                                    ' A parameter typed as a subclass of ApplicationBase also
                                    ' passes, and Invoke then needs _application to be of that
                                    ' subclass.
                                    If Not GetType(ApplicationBase).IsAssignableFrom(_parameterInfos.First().ParameterType) Then
                                        Continue For
                                    End If

                                    'Invoke the constructor.
                                    Yield CType(_constructorInfo.Invoke(New Object(0) {_application}), ApplicationExtension)

                                Next

                            End If

                        Next

                    End Using
                Next

            End Using

        End Function

    End Class

End Namespace

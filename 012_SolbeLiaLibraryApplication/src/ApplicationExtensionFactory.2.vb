Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Common
Imports Microsoft.Win32
Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports System.Reflection

Namespace SolbeLia.Library.Application
''' <summary>
''' Builds extensions only for subkeys under the user's extension key that are enabled and have a
''' matching DLL next to the application assembly.
''' </summary>
Public Class ApplicationExtensionFactory
    ''' <summary>
    ''' In its current state, this factory is quite inefficient and will attempt to create every
    ''' single plug-in in the current directory. Down the road this can be made more efficient,
    ''' but it's good enough for a first step.
    ''' </summary>
    Public Iterator Function GetExtensions(ByVal Application As ApplicationBase) As IEnumerable(Of ApplicationExtension)
        ' The key stays open until enumeration finishes or the enumerator is disposed, because
        ' this is an iterator.
        Using ExtensionsKey = Registry.CurrentUser.OpenSubKey(Application._extensionRegistryKey)
            If ExtensionsKey IsNot Nothing Then
                Dim SubKeyNames() As String = ExtensionsKey.GetSubKeyNames()
                Dim DirectoryName As String = Path.GetDirectoryName(Application.GetType.Assembly.Location)

                For Each SubKeyName In SubKeyNames
                    Using CurrentSubKey = ExtensionsKey.OpenSubKey(SubKeyName)
                        ' A missing value or one of any other kind skips the subkey, so a string
                        ' "1" does not enable it.
                        If CurrentSubKey.GetValueNames.Contains("IsEnabled") AndAlso CurrentSubKey.GetValueKind("IsEnabled") = RegistryValueKind.DWord Then
                            Dim IsEnabled As Integer = CurrentSubKey.GetValue("IsEnabled", 0)
                            ' Only exactly 1 enables; 0 or any other number is treated as
                            ' disabled.
                            If IsEnabled = 1 Then
                                ' The subkey name must equal the DLL name without extension, e.g.
                                ' subkey "Plot" loads "<app folder>\Plot.dll".
                                Dim FileName As String = String.Format("{0}\{1}.dll", DirectoryName, SubKeyName)

                                If File.Exists(FileName) Then
                                    ' Exceptions from loading, reading types or invoking a
                                    ' constructor are not caught; they end the enumeration at the
                                    ' caller.
                                    Dim NewAssembly As Assembly = Assembly.LoadFile(FileName)

                                    For Each ObjectType In NewAssembly.GetTypes
                                        If GetType(ApplicationExtension).IsAssignableFrom(ObjectType) Then
                                            Dim Constructors() = ObjectType.GetConstructors
                                            ' Every qualifying public constructor yields its own
                                            ' instance, so two such constructors give two
                                            ' extensions of one type.
                                            For Each constructor In Constructors
                                                Dim ParameterInfos() = constructor.GetParameters
                                                If ParameterInfos.Count = 1 Then
                                                    ' The parameter type must be ApplicationBase or a
                                                    ' subclass; the passed application has to be of that
                                                    ' type for the call to succeed.
                                                    If GetType(ApplicationBase).IsAssignableFrom(ParameterInfos.First.ParameterType) Then
                                                        ' This will create an instance of the object that extends ApplicationExtension.
                                                        Yield DirectCast(constructor.Invoke(New Object() {Application}), ApplicationExtension)
                                                    End If
                                                End If
                                            Next
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    End Using
                Next
            End If
        End Using
    End Function
End Class
End Namespace

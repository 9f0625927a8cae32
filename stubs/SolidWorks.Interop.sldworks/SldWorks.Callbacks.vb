' Stands in for the part of SolidWorks.Interop.sldworks.SldWorks that a user's click goes through: the host finds the
' callback object an add-in named (SetAddinCallbackInfo2) and the commands it put into its command groups and menus,
' and calls their callback and enable methods by name. The runner (stubs/SwHost) reads them here.
Namespace SolidWorks.Interop.sldworks

    Partial Public Class SldWorks

        ''' <summary>The object on which the callbacks of the add-in with this cookie are called, or Nothing.</summary>
        Public Function GetAddinCallbackObject(Cookie As Integer) As Object
            Dim callbacks As Object = Nothing
            _addInCallbacks.TryGetValue(Cookie, callbacks)
            Return callbacks
        End Function

        ''' <summary>
        ''' The commands the add-in with this cookie can be clicked through: (group or menu title, command name, callback,
        ''' enable method) for each command group item, then each menu item once (AddMenuItem3 adds it for each document
        ''' type and keeps no enable method: Nothing).
        ''' </summary>
        Public Function GetAddinCommands(Cookie As Integer) As List(Of Tuple(Of String, String, String, String))
            Dim commands As New List(Of Tuple(Of String, String, String, String))
            Dim manager As CommandManagerItem = Nothing
            If _commandManagers.TryGetValue(Cookie, manager) Then
                For Each group In manager.Groups.Values
                    For Each item In group.Items
                        commands.Add(Tuple.Create(group.Title, item.Item1, item.Item2, item.Item3))
                    Next
                Next
            End If
            For Each entry In _menuItems.Select(Function(m) m.Substring(m.IndexOf("|"c) + 1)).Distinct()
                Dim menuItem = entry.Split({"|"c}, 2)
                Dim names = menuItem(0).Split("@"c)
                commands.Add(Tuple.Create(names.Last(), names.First(), menuItem(1), CStr(Nothing)))
            Next
            Return commands
        End Function

    End Class

End Namespace

Imports System.Windows.Threading
Imports HarmonyLib

''' <summary>
''' Plays the part of the framework's Dispatcher.Invoke(Delegate, ParamArray Object()), which Mono's WindowsBase
''' leaves unimplemented (it throws NotImplementedException): the editors' background tests and reads hand their
''' results to the editor's dispatcher through it. The call is queued on the dispatcher with BeginInvoke, which Mono
''' implements, and waits until the dispatcher has run it, as the framework does.
''' </summary>
Friend Module DispatcherInvoke

    Private _patched As Boolean

    Public Sub Patch()
        If _patched Then Return
        Dim harmony As New Harmony("ProfileEditor.Tests.DispatcherInvoke")
        harmony.Patch(AccessTools.Method(GetType(Dispatcher), NameOf(Dispatcher.Invoke), {GetType([Delegate]), GetType(Object())}), prefix:=New HarmonyMethod(AccessTools.Method(GetType(DispatcherInvoke), NameOf(Invoke))))
        _patched = True
    End Sub

    Private Function Invoke(__instance As Dispatcher, __0 As [Delegate], __1 As Object(), ByRef __result As Object) As Boolean
        If __instance.CheckAccess() Then
            __result = __0.DynamicInvoke(__1)
            Return False
        End If
        Dim result As Object = Nothing
        Dim failure As Exception = Nothing
        Dim operation = __instance.BeginInvoke(DispatcherPriority.Normal, New Action(
            Sub()
                Try
                    result = __0.DynamicInvoke(__1)
                Catch ex As Reflection.TargetInvocationException
                    failure = ex.InnerException
                End Try
            End Sub))
        While operation.Status <> DispatcherOperationStatus.Completed AndAlso operation.Status <> DispatcherOperationStatus.Aborted
            Threading.Thread.Sleep(5)
        End While
        If failure IsNot Nothing Then Throw failure
        __result = result
        Return False
    End Function

End Module

Imports System.Runtime.CompilerServices
Imports System.Threading
Imports System.Windows.Threading
Imports HarmonyLib

''' <summary>
''' Plays the part of the framework's DispatcherSynchronizationContext, which Mono's WindowsBase
''' leaves unimplemented (its constructor throws NotImplementedException): the editors hand their
''' property changes to their dispatcher through Rx's ObserveOnDispatcher, which posts through that
''' context. A posted callback is queued on the context's dispatcher, as the framework does.
''' </summary>
Friend Module DispatcherContext

    Private ReadOnly _dispatchers As New ConditionalWeakTable(Of DispatcherSynchronizationContext, Dispatcher)
    Private _patched As Boolean

    Public Sub Patch()
        If _patched Then Return
        Dim harmony As New Harmony("ProfileEditor.Tests")
        harmony.Patch(AccessTools.Constructor(GetType(DispatcherSynchronizationContext), {GetType(Dispatcher)}), prefix:=New HarmonyMethod(AccessTools.Method(GetType(DispatcherContext), NameOf(Create))))
        harmony.Patch(AccessTools.Method(GetType(DispatcherSynchronizationContext), "Post"), prefix:=New HarmonyMethod(AccessTools.Method(GetType(DispatcherContext), NameOf(Post))))
        _patched = True
    End Sub

    Private Function Create(__instance As DispatcherSynchronizationContext, __0 As Dispatcher) As Boolean
        _dispatchers.Add(__instance, __0)
        Return False
    End Function

    Private Function Post(__instance As DispatcherSynchronizationContext, __0 As SendOrPostCallback, __1 As Object) As Boolean
        Dim dispatcher As Dispatcher = Nothing
        If Not _dispatchers.TryGetValue(__instance, dispatcher) Then Return True
        dispatcher.BeginInvoke(DispatcherPriority.Normal, __0, __1)
        Return False
    End Function

End Module

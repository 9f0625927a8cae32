Imports System.Activities
Imports System.ComponentModel

Namespace SolbeLia.ObveVik.Activities

    ''' <summary>
    ''' Makes a new list and runs its body with it as List, so the add/remove steps in the body fill
    ''' it; the filled list is the result.
    ''' </summary>
    Public Class UsingList(Of T)
        Inherits ObveVikActivityBase

        <Browsable(False)>
        Public Property UseList As UseListDelegate(Of List(Of T))

        <Category("Output")>
        <Description("The list filled by the steps of the body.")>
        Public Property Result As OutArgument(Of List(Of T))

        Private ReadOnly _list As New Variable(Of List(Of T))

        Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
            MyBase.CacheMetadata(metadata)
            metadata.AddImplementationVariable(_list)
        End Sub

        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim cw = GetObveVik(context)
            If cw IsNot Nothing AndAlso cw.IsCancellationRequested Then Return
            MyBase.Execute(context)
            If Not IsEnabled.Get(context) Then
                OnCompleted(context)
                Return
            End If

            Dim list As New List(Of T)
            _list.Set(context, list)
            Result.Set(context, list)
            If UseList IsNot Nothing AndAlso UseList.Handler IsNot Nothing Then
                Dim args As New Dictionary(Of String, Object) From {{"List", list}}
                context.ScheduleDelegate(UseList, args, AddressOf OnCompleted)
            Else
                OnCompleted(context)
            End If
        End Sub

    End Class

End Namespace

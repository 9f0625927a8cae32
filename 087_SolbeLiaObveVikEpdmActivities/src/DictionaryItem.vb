Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities

''' <summary>
''' Reads the value stored under Key in a dictionary that a workflow variable holds.
''' </summary>
<CLSCompliant(False)>
Public Class GetDictionaryItem(Of TKey, TValue)
    Inherits ObveVikActivityBase

    <RequiredArgument>
    <Category("Input")>
    <Description("Dictionary to read.")>
    Public Property Dictionary As InArgument(Of Dictionary(Of TKey, TValue))

    <RequiredArgument>
    <Category("Input")>
    <Description("Key of the item.")>
    Public Property Key As InArgument(Of TKey)

    <Category("Output")>
    <Description("Returns the value of the item.")>
    Public Property Value As OutArgument(Of TValue)

    Protected Overrides Sub Execute(context As NativeActivityContext)
        MyBase.Execute(context)
        If Not IsEnabled.Get(context) Then
            OnCompleted(context)
            Return
        End If

        Value.Set(context, Dictionary.Get(context)(Key.Get(context)))
        OnCompleted(context)
    End Sub
End Class

''' <summary>
''' Stores Value under Key in a dictionary that a workflow variable holds, replacing any value
''' stored there before.
''' </summary>
<CLSCompliant(False)>
Public Class SetDictionaryItem(Of TKey, TValue)
    Inherits ObveVikActivityBase

    <RequiredArgument>
    <Category("Input")>
    <Description("Dictionary to write.")>
    Public Property Dictionary As InArgument(Of Dictionary(Of TKey, TValue))

    <RequiredArgument>
    <Category("Input")>
    <Description("Key of the item.")>
    Public Property Key As InArgument(Of TKey)

    <Category("Input")>
    <Description("Value of the item.")>
    Public Property Value As InArgument(Of TValue)

    Protected Overrides Sub Execute(context As NativeActivityContext)
        MyBase.Execute(context)
        If Not IsEnabled.Get(context) Then
            OnCompleted(context)
            Return
        End If

        Dictionary.Get(context)(Key.Get(context)) = Value.Get(context)
        OnCompleted(context)
    End Sub
End Class

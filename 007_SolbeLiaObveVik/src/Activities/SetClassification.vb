' Obsolete activity that checks a classification id and an item and then completes, setting
' nothing on the item. Unlike the clearing activity, it runs the base Execute and completes early
' when IsEnabled is false.
Imports System.Activities
Imports System.Activities.Expressions
Imports SolbeLia.ObveVik.Activities.Api
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Activities

Namespace SolbeLia.ObveVik.Activities
<Obsolete()>
Public Class SetClassification
    Inherits ObveVikActivityBase

    <RequiredArgument>
    <Category("Input")>
    <Description("Item whose classification should be set.")>
    Public Property Item As InArgument(Of IItem) = New VisualBasicValue(Of IItem)("Item")

    <RequiredArgument>
    <Category("Input")>
    <Description("Id of the classification sction in ObveVik profile.")>
    Public Property ClassificationRef As InArgument(Of String)

    Protected Overrides Sub Execute(context As NativeActivityContext)
        MyBase.Execute(context)
        If Not IsEnabled.Get(context) Then
            OnCompleted(context)
            Return
        End If

        ' The classification id is checked before the item, so with both missing the
        ' classification error is the one raised; an empty string counts as missing.
        If String.IsNullOrEmpty(Me.ClassificationRef.Get(context)) Then
            Throw New ArgumentException("Classification is not defined.")
        End If

        If Me.Item.Get(context) Is Nothing Then
            Throw New ArgumentException("Item is null.")
        End If

        OnCompleted(context)
    End Sub

End Class
End Namespace

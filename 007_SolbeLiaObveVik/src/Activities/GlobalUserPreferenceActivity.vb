' Reads a user preference from the current document context and writes it to a workflow output
' argument. The generic base class handles the workflow steps. It checks for cancellation and the
' IsEnabled flag, reads the integer id from UserPreferenceRef and resolves the current context
' through IDocumentContextService. It then passes both to GetUserPreference. Each concrete
' subclass only fixes T to Boolean, Integer, Double or String and forwards the call to the
' matching typed getter on IDocumentContext.
Imports System.Activities.Presentation

Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad



Namespace SolbeLia.ObveVik.Activities

    Public MustInherit Class GetGlobalUserPreference(Of T)
        Inherits ObveVikActivityBase

        Protected Sub New()
        End Sub

        <System.Activities.RequiredArgument>
        <System.ComponentModel.Category("Input")>
        <System.ComponentModel.Description("User preference type")>
        Public Property UserPreferenceRef As System.Activities.InArgument(Of Int32)

        <System.Activities.RequiredArgument>
        <System.ComponentModel.Category("Output")>
        <System.ComponentModel.Description("User preference value")>
        Public Property Value As System.Activities.OutArgument(Of T)

        ''' <summary>
        ''' This is the only point that varies by type: a subclass picks the getter matching T, and
        ''' the base class stores the result in Value without converting it.
        ''' </summary>
        Protected MustOverride Function GetUserPreference(dc As IDocumentContext, pref As Int32) As T

        Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
            ' On cancellation the method returns before any argument is read and without calling
            ' OnCompleted, so Value stays unset.
            If IsCancellationRequested(context) Then
                Exit Sub
            End If

            MyBase.Execute(context)

            ' A disabled activity still completes, so the workflow goes on, but it never touches
            ' the document context and Value is not written.
            If Not Me.IsEnabled.[Get](context) Then
                Me.OnCompleted(context)
                Exit Sub
            End If

            Dim prefRef = Me.UserPreferenceRef.[Get](context)

            Dim obveVikImpl = GetObveVik(context)

            ' The context is looked up on every execution rather than cached, so the preference
            ' comes from whichever document is current when this activity runs.
            Dim dc = Me.GetService(Of IDocumentContextService)(context).GetContext(DocumentContextType.CURRENT)

            Dim userPref = Me.GetUserPreference(dc, prefRef)

            '' Write result to output value
            Me.Value.[Set](context, userPref)

            Me.OnCompleted(context)
        End Sub
    End Class

    ''' <summary>
    ''' The designer type named here is also used by SetGlobalUserPreferenceBoolean, so both
    ''' directions share one editing surface.
    ''' </summary>
    <ActivityGroup("Interact with ObveVik")>
    <System.ComponentModel.Designer("SolbeLia.ObveVik.Activities.GlobalUserPreferenceBooleanDesigner, SolbeLia.ObveVik.Activities")>
    Public Class GetGlobalUserPreferenceBoolean
        Inherits GetGlobalUserPreference(Of Boolean)

        Public Sub New()
        End Sub

        Protected Overrides Function GetUserPreference(dc As IDocumentContext, pref As Integer) As Boolean
            Return dc.GetUserPreferenceBoolean(pref)
        End Function
    End Class

    <ActivityGroup("Interact with ObveVik")>
    <System.ComponentModel.Designer("SolbeLia.ObveVik.Activities.GlobalUserPreferenceIntegerDesigner, SolbeLia.ObveVik.Activities")>
    Public Class GetGlobalUserPreferenceInteger
        Inherits GetGlobalUserPreference(Of Integer)

        Public Sub New()
        End Sub

        Protected Overrides Function GetUserPreference(dc As IDocumentContext, pref As Integer) As Integer
            Return dc.GetUserPreferenceInteger(pref)
        End Function
    End Class

    <ActivityGroup("Interact with ObveVik")>
    <System.ComponentModel.Designer("SolbeLia.ObveVik.Activities.GlobalUserPreferenceDoubleDesigner, SolbeLia.ObveVik.Activities")>
    Public Class GetGlobalUserPreferenceDouble
        Inherits GetGlobalUserPreference(Of Double)

        Public Sub New()
        End Sub

        Protected Overrides Function GetUserPreference(dc As IDocumentContext, pref As Integer) As Double
            Return dc.GetUserPreferenceDouble(pref)
        End Function
    End Class

    <ActivityGroup("Interact with ObveVik")>
    <System.ComponentModel.Designer("SolbeLia.ObveVik.Activities.GlobalUserPreferenceStringDesigner, SolbeLia.ObveVik.Activities")>
    Public Class GetGlobalUserPreferenceString
        Inherits GetGlobalUserPreference(Of String)

        Public Sub New()
        End Sub

        Protected Overrides Function GetUserPreference(dc As IDocumentContext, pref As Integer) As String
            Return dc.GetUserPreferenceString(pref)
        End Function
    End Class

End Namespace

' Writes a user preference into the current document context from workflow inputs. The generic
' base class reads the integer id from UserPreferenceRef and the typed value from Value. It then
' gets the current context from IDocumentContextService and passes all three to SetUserPreference.
' Each subclass fixes T and calls the matching typed setter, so the value reaches the context
' unconverted. These classes reuse the designers of the Get counterparts but are listed under a
' different toolbox group.
Imports System.Activities.Presentation
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik.Activities

    Public MustInherit Class SetGlobalUserPreference(Of T)
        Inherits ObveVikActivityBase

        Protected Sub New()
        End Sub

        <System.Activities.RequiredArgument>
        <System.ComponentModel.Category("Input")>
        <System.ComponentModel.Description("User preference type")>
        Public Property UserPreferenceRef As System.Activities.InArgument(Of Int32)

        <System.Activities.RequiredArgument>
        <System.ComponentModel.Category("Input")>
        <System.ComponentModel.Description("User preference value")>
        Public Property Value As System.Activities.InArgument(Of T)

        ''' <summary>
        ''' A subclass chooses the IDocumentContext setter whose parameter type matches T. No value
        ''' is returned, so the activity has no output argument.
        ''' </summary>
        Protected MustOverride Sub SetUserPreference(dc As IDocumentContext, pref As Int32, value As T)

        Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
            ' If cancellation is requested, the method returns before anything is written to the
            ' document context.
            If IsCancellationRequested(context) Then
                Exit Sub
            End If

            MyBase.Execute(context)

            ' A disabled activity completes at once and leaves the preference unchanged.
            If (Not Me.IsEnabled.Get(context)) Then
                Me.OnCompleted(context)
                Exit Sub
            End If

            Dim pref As Int32 = Me.UserPreferenceRef.Get(context)

            ' Both arguments are read before the document context is resolved, so a missing
            ' RequiredArgument fails before the service lookup.
            Dim userPref As T = Value.Get(context)

            Dim obveVikImpl As ObveVikImplementation = Me.GetObveVik(context)

            ' The current context is resolved at each run, so the write goes to whichever document
            ' is current at that moment.
            Dim dc = Me.GetService(Of IDocumentContextService)(context).GetContext(DocumentContextType.CURRENT)

            Me.SetUserPreference(dc, pref, userPref)

            Me.OnCompleted(context)
        End Sub
    End Class

    <ActivityGroup("Interact with Documents")>
    <System.ComponentModel.Designer("SolbeLia.ObveVik.Activities.GlobalUserPreferenceBooleanDesigner, SolbeLia.ObveVik.Activities")>
    Public Class SetGlobalUserPreferenceBoolean
        Inherits SetGlobalUserPreference(Of Boolean)

        Public Sub New()
        End Sub

        Protected Overrides Sub SetUserPreference(dc As IDocumentContext, pref As Integer, value As Boolean)
            dc.SetUserPreferenceBoolean(pref, value)
        End Sub
    End Class

    <ActivityGroup("Interact with Documents")>
    <System.ComponentModel.Designer("SolbeLia.ObveVik.Activities.GlobalUserPreferenceIntegerDesigner, SolbeLia.ObveVik.Activities")>
    Public Class SetGlobalUserPreferenceInteger
        Inherits SetGlobalUserPreference(Of Integer)

        Public Sub New()
        End Sub

        Protected Overrides Sub SetUserPreference(dc As IDocumentContext, pref As Integer, value As Integer)
            dc.SetUserPreferenceInteger(pref, value)
        End Sub
    End Class

    <ActivityGroup("Interact with Documents")>
    <System.ComponentModel.Designer("SolbeLia.ObveVik.Activities.GlobalUserPreferenceDoubleDesigner, SolbeLia.ObveVik.Activities")>
    Public Class SetGlobalUserPreferenceDouble
        Inherits SetGlobalUserPreference(Of Double)

        Public Sub New()
        End Sub

        Protected Overrides Sub SetUserPreference(dc As IDocumentContext, pref As Integer, value As Double)
            dc.SetUserPreferenceDouble(pref, value)
        End Sub
    End Class

    <ActivityGroup("Interact with Documents")>
    <System.ComponentModel.Designer("SolbeLia.ObveVik.Activities.GlobalUserPreferenceStringDesigner, SolbeLia.ObveVik.Activities")>
    Public Class SetGlobalUserPreferenceString
        Inherits SetGlobalUserPreference(Of String)

        Public Sub New()
        End Sub

        Protected Overrides Sub SetUserPreference(dc As IDocumentContext, pref As Integer, value As String)
            dc.SetUserPreferenceString(pref, value)
        End Sub
    End Class

End Namespace

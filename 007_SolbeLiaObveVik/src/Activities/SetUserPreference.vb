' Sets one user preference on a document through a typed value. The generic base reads the
' preference number, the value and the option number, checks the document, and then calls an
' abstract setter. Each of the four subclasses binds that setter to the document method for
' Boolean, Integer, Double or String values, and each has its own designer. Adding a new value
' type means one more subclass that overrides SetUserPreference.
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik


Namespace SolbeLia.ObveVik.Activities
    <Activities.Api.ActivityGroup("Interact with Documents")>
    Public MustInherit Class SetUserPreferenceBase(Of T)
        Inherits DocumentActivity

        ''' <summary>
        ''' Returns or sets user preference type.
        ''' </summary>
        <Category("Input")>
        <Description("User preference type")>
        <RequiredArgument>
        Public Property UserPreferenceRef As InArgument(Of Integer)

        ''' <summary>
        ''' Returns or sets user preference value to be set.
        ''' </summary>
        <Category("Input")>
        <Description("User preference value")>
        <RequiredArgument>
        Public Property Value As InArgument(Of T)

        ''' <summary>
        ''' Returns or sets user preference option.
        ''' </summary>
        <Category("Input")>
        <Description("User preference option")>
        <RequiredArgument>
        Public Property UserPreferenceOptionRef As InArgument(Of Integer)

        Protected Overloads Overrides Sub Execute(context As NativeActivityContext)

            ' This uses the shared cancellation helper, not the inline token check the other
            ' activities use. A cancelled run returns without calling OnCompleted.
            If Me.IsCancellationRequested(context) Then Return

            MyBase.Execute(context)

            If Not Me.IsEnabled.Get(context) Then
                Me.OnCompleted(context)
                Return
            End If

            ' All three arguments are evaluated before the null check, so their expressions run
            ' even when the document is missing.
            Dim document_reference = DirectCast(Me.Document.Get(context), DocumentReference)
            Dim pref As Integer = Me.UserPreferenceRef.Get(context)
            Dim value As T = Me.Value.Get(context)
            Dim opt As Integer = Me.UserPreferenceOptionRef.Get(context)

            ' Unlike SelectById, a missing document is an error here. The reference is checked,
            ' but its Document property is not.
            If document_reference Is Nothing Then
                Throw New ArgumentNullException("Document", "Document is not set.")
            End If

            ' The override does the actual work; completion follows only if it returns without
            ' throwing.
            Me.SetUserPreference(document_reference, value, pref, opt)

            Me.OnCompleted(context)

        End Sub

        ''' <summary>
        ''' Overrides get a reference that is not Nothing, but they must handle doc.Document
        ''' themselves.
        ''' </summary>
        Protected MustOverride Sub SetUserPreference(doc As DocumentReference, value As T, pref As Integer, opt As Integer)

    End Class

    <Activities.Api.ActivityGroup("Interact with Documents")>
    <Designer("SolbeLia.ObveVik.Activities.UserPreferenceBooleanDesigner, SolbeLia.ObveVik.Activities")>
    Public Class SetUserPreferenceBoolean
        Inherits SetUserPreferenceBase(Of Boolean)

        Protected Overrides Sub SetUserPreference(doc As DocumentReference, value As Boolean, pref As Integer, opt As Integer)
            ' The document method takes the preference, then the value, then the option, which is
            ' a different order from this override's own parameters.
            doc.Document.SetUserPreferenceBoolean(pref, value, opt)
        End Sub


    End Class

    <Activities.Api.ActivityGroup("Interact with Documents")>
    <Designer("SolbeLia.ObveVik.Activities.UserPreferenceIntegerDesigner, SolbeLia.ObveVik.Activities")>
    Public Class SetUserPreferenceInteger
        Inherits SetUserPreferenceBase(Of Integer)

        Protected Overrides Sub SetUserPreference(doc As DocumentReference, value As Integer, pref As Integer, opt As Integer)
            ' This follows the same argument order as the Boolean setter: preference, value,
            ' option.
            doc.Document.SetUserPreferenceInteger(pref, value, opt)
        End Sub

    End Class

    <Activities.Api.ActivityGroup("Interact with Documents")>
    <Designer("SolbeLia.ObveVik.Activities.UserPreferenceDoubleDesigner, SolbeLia.ObveVik.Activities")>
    Public Class SetUserPreferenceDouble
        Inherits SetUserPreferenceBase(Of Double)

        Protected Overrides Sub SetUserPreference(doc As DocumentReference, value As Double, pref As Integer, opt As Integer)
            ' The Double value is passed through as it is, with no range or unit conversion here.
            doc.Document.SetUserPreferenceDouble(pref, value, opt)
        End Sub

    End Class

    <Activities.Api.ActivityGroup("Interact with Documents")>
    <Designer("SolbeLia.ObveVik.Activities.UserPreferenceStringDesigner, SolbeLia.ObveVik.Activities")>
    Public Class SetUserPreferenceString
        Inherits SetUserPreferenceBase(Of String)

        Protected Overrides Sub SetUserPreference(doc As DocumentReference, value As String, pref As Integer, opt As Integer)
            ' A Nothing string is passed through unchanged, because the base only checks the
            ' document reference.
            doc.Document.SetUserPreferenceString(pref, value, opt)
        End Sub

    End Class

End Namespace

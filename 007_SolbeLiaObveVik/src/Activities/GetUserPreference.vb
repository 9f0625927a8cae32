' Reads a typed user preference from a document, chosen by two integer codes: a preference and an
' option. The generic base does the cancellation and enabled checks, reads the arguments and sets
' the output. Each subclass only picks the typed getter on the document, so the output type is
' fixed by the subclass.
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities

  ''' <summary>
  ''' T is the type of the Value output and of the abstract reader's result.
  ''' </summary>
  Public MustInherit Class GetUserPreferenceBase(Of T)
    Inherits DocumentActivity

    <RequiredArgument, Category("Input"), Description("User preference type")>
    Public Property UserPreferenceRef As InArgument(Of Integer)

    <RequiredArgument, Category("Input"), Description("User preference option")>
    Public Property UserPreferenceOptionRef As InArgument(Of Integer)

    <RequiredArgument, Category("Output"), Description("User preference value")>
    Public Property Value As OutArgument(Of T)

    ''' <summary>
    ''' Each subclass forwards to the document getter that matches T.
    ''' </summary>
    Protected MustOverride Function GetUserPreference(
        doc As DocumentReference,
        pref As Integer,
        opt As Integer) As T
    Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
      If IsCancellationRequested(context) Then Return
      MyBase.Execute(context)

      If Not IsEnabled.Get(context) Then
        OnCompleted(context)
        Return
      End If

      ' DirectCast throws InvalidCastException if Document holds something other than a
      ' DocumentReference; this happens before the null check below.
      Dim doc = DirectCast(Document.Get(context), DocumentReference)
      Dim pref As Integer = UserPreferenceRef.Get(context)
      Dim opt As Integer = UserPreferenceOptionRef.Get(context)
      ' The two codes are read first, but a missing document still stops the activity before any
      ' lookup.
      If doc Is Nothing Then Throw New ArgumentNullException("Document", "Document is not set.")

      Dim res As T = GetUserPreference(doc, pref, opt)
      ' Value is set before completing, so the output is available as soon as the activity
      ' finishes.
      Value.Set(context, res)
      OnCompleted(context)
    End Sub
  End Class

  ''' <summary>
  ''' Reads a Boolean preference; the Integer, Double and String variants below differ only in the
  ''' getter called.
  ''' </summary>
  <ActivityGroup("Interact with Documents")> _
  <Designer("SolbeLia.ObveVik.Activities.UserPreferenceBooleanDesigner, SolbeLia.ObveVik.Activities")> _
  Public Class GetUserPreferenceBoolean
    Inherits GetUserPreferenceBase(Of Boolean)
    Protected Overrides Function GetUserPreference(doc As DocumentReference, pref As Integer, opt As Integer) As Boolean
      Return doc.Document.GetUserPreferenceBoolean(pref, opt)
    End Function
  End Class

  <ActivityGroup("Interact with Documents")> _
  <Designer("SolbeLia.ObveVik.Activities.UserPreferenceIntegerDesigner, SolbeLia.ObveVik.Activities")> _
  Public Class GetUserPreferenceInteger
    Inherits GetUserPreferenceBase(Of Integer)
    Protected Overrides Function GetUserPreference(doc As DocumentReference, pref As Integer, opt As Integer) As Integer
      Return doc.Document.GetUserPreferenceInteger(pref, opt)
    End Function
  End Class

  <ActivityGroup("Interact with Documents")> _
  <Designer("SolbeLia.ObveVik.Activities.UserPreferenceDoubleDesigner, SolbeLia.ObveVik.Activities")> _
  Public Class GetUserPreferenceDouble
    Inherits GetUserPreferenceBase(Of Double)
    Protected Overrides Function GetUserPreference(doc As DocumentReference, pref As Integer, opt As Integer) As Double
      Return doc.Document.GetUserPreferenceDouble(pref, opt)
    End Function
  End Class

  <ActivityGroup("Interact with Documents")> _
  <Designer("SolbeLia.ObveVik.Activities.UserPreferenceStringDesigner, SolbeLia.ObveVik.Activities")> _
  Public Class GetUserPreferenceString
    Inherits GetUserPreferenceBase(Of String)
    Protected Overrides Function GetUserPreference(doc As DocumentReference, pref As Integer, opt As Integer) As String
      Return doc.Document.GetUserPreferenceString(pref, opt)
    End Function
  End Class
End Namespace

' Defines the base for custom actions, which builds its step list once from the child step
' sections of the referenced custom action. A shared Execute runs those steps against a context
' and can then apply changes to the selected items. TypedCustomAction exposes the custom action as
' a specific section type. CustomAction runs its steps through the shared Execute, with the
' section's ApplyChanges flag deciding whether changes are applied.
Imports System.Threading
Namespace SolbeLia.ObveVik
Public MustInherit Class CustomActionBase

    Private _section As CustomActionReferenceSectionBase
    Private _steps As IEnumerable(Of CustomActionStep)

    Protected Sub New(referenceSection As CustomActionReferenceSectionBase)
        Me._section = referenceSection
        ' Without a custom action, Steps is an empty array, so Execute runs no steps.
        If Me._section.CustomAction IsNot Nothing Then
            Dim stepDefinitions = Me._section.CustomAction.FindChildren(Of CustomActionStepSection)(Nothing)
            Me._steps = CustomActionStep.Create(stepDefinitions)
        Else
            Me._steps = New CustomActionStep() {}
        End If
    End Sub

    Public ReadOnly Property Section() As CustomActionReferenceSectionBase
        Get
            Return Me._section
        End Get
    End Property

    Protected ReadOnly Property Steps() As IEnumerable(Of CustomActionStep)
        Get
            Return Me._steps
        End Get
    End Property

    Public Overridable Sub Execute(context As CustomActionExecutionContext, token As CancellationToken)
    End Sub

    Public Shared Sub Execute(context As CustomActionExecutionContext, actionSteps As IEnumerable(Of CustomActionStep), token As CancellationToken, applyChanges As Boolean)

        ' Steps run in sequence, each with the same context and token; any response to
        ' cancellation is left to the individual steps.
        For Each [step] In actionSteps
            [step].Execute(context, token)
        Next

        ' Changes are applied only after every step has finished, once for each selected item in
        ' the context.
        If applyChanges Then
            For Each selectedItem In context.Selections

                selectedItem.ApplyChanges()
            Next
        End If

    End Sub

End Class

Public MustInherit Class TypedCustomAction(Of T As CustomActionSectionBase)
    Inherits CustomActionBase

    Protected Sub New(referenceSection As CustomActionReferenceSectionBase)
        MyBase.New(referenceSection)
    End Sub

    Public Shadows ReadOnly Property Section As T
        Get
            ' A missing custom action gives Nothing, which CustomAction.Execute treats as nothing
            ' to run; a custom action of another type makes the cast throw.
            If MyBase.Section.CustomAction Is Nothing Then Return Nothing
            Return CType(CObj(MyBase.Section.CustomAction), T)
        End Get
    End Property

End Class

Public Class CustomAction
    Inherits TypedCustomAction(Of CustomActionSection)

    Public Sub New(referenceSection As CustomActionReferenceSectionBase)
        MyBase.New(referenceSection)
    End Sub

    Public Overrides Sub Execute(context As CustomActionExecutionContext, token As CancellationToken)
        If Me.Section Is Nothing Then Return
        CustomActionBase.Execute(context, Me.Steps, token, Me.Section.ApplyChanges)
    End Sub

End Class

End Namespace

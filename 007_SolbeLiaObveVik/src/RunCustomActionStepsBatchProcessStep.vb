' Runs the custom actions that a print profile section lists for the BOM row stored in the
' context. The profile is found by ProfileRef under the application's profile root. Each
' referenced custom action runs in its own PrintModeExecutionContext over an Item wrapping the
' row, and both are disposed once its steps finish.
Imports System.Linq
Imports System.Threading
Imports System.Xml.Serialization

Namespace SolbeLia.ObveVik
    Public Class RunCustomActionStepsBatchProcessStep
        Inherits BatchProcessStep

        <XmlAttribute>
        Public Property ProfileRef As String

        Public Overrides Function ToString() As String
            Return "Run custom action steps"
        End Function

        Public Overrides Sub DoExecute(context As BatchProcessExecutionContext, token As CancellationToken)
            MyBase.DoExecute(context, token)

            ' With no row under "BomRow" the step does nothing beyond the base log line, and a
            ' ProfileRef with no match also runs nothing.
            Dim row = context.GetObject(Of BomRow)("BomRow")
            If row IsNot Nothing Then
                Dim currentMode = Me.Mode(context)
                Dim presenter = DirectCast(DirectCast(currentMode.Presenter, BatchModePresenter).CurrentStatePresenter, PrintModeProcessStatePresenter)

                Dim printProfile = currentMode.Application.Profile.Root.FindChild(Of PrintProfileSection)(ProfileRef)
                If printProfile IsNot Nothing Then
                    For Each crs In printProfile.ForEachCustomActionReferences.FindChildren(Of CustomActionReferenceSection)()
                        If crs.CustomAction IsNot Nothing Then
                            ' An action whose steps are all connection steps is passed over. Once
                            ' it has any other step, the steps created below include the
                            ' connection steps as well.
                            If crs.CustomAction.FindChildren(Of CustomActionStepSection)().Where(Function(s) TypeOf s IsNot ConnectionActionStepSection).Count <> 0 Then
                                Using x = New Item(Nothing, row.Key, row, Nothing, Nothing, Nothing)
                                    Using crContext = New PrintModeExecutionContext(currentMode, crs, x)
                                        Dim crSteps = crContext.CreateSteps(crs.CustomAction.FindChildren(Of CustomActionStepSection)())

                                        ' Run the custom steps
                                        CustomActionBase.Execute(crContext, crSteps, token, False)
                                    End Using
                                End Using
                            End If
                        End If
                    Next
                End If
            End If
        End Sub
    End Class
End Namespace

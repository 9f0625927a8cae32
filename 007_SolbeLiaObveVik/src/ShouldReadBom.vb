' Sets the condition on top of the condition stack to true only when the presenter has a table
' view user interface whose table view presenter is a PropertiesTableViewPresenter; otherwise it
' sets it to false. With no condition on the stack, nothing is changed.
Imports System.Activities
Imports Microsoft.VisualBasic.Activities

Namespace SolbeLia.ObveVik

  Public Class ShouldReadBom
      Inherits ActivityBase

      Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
          MyBase.Execute(context)

          Dim stacks As New ResourceStacks(context)

          Dim obveVik As ObveVik.Api.ObveVik = stacks.ObveVik.Peek
          Dim presenter As DocumentManagerModePresenter = obveVik.DocumentManagerMode.Presenter

          Dim condition = stacks.Condition.Peek

          If condition IsNot Nothing Then
              ' Reset to false first, so any check that fails below leaves false.
              condition.Value = False

              If presenter.TableViewUserInterface IsNot Nothing Then

                  'If we are executing the table view then we should be adding managed rows that 
                  'match the iterative index.
                  Dim tablePresenter = TryCast(presenter.TableViewPresenter, PropertiesTableViewPresenter)
                  If tablePresenter IsNot Nothing Then

                      condition.Value = True

                  End If

              End If

          End If

          ' Completes directly, since no child is scheduled.
          MyBase.OnCompleted(context, Nothing)
      End Sub

  End Class

End Namespace

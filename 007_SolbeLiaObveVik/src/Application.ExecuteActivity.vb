' Runs a named workflow activity from the loaded profile. The activity section is looked up by
' name, the first available mode whose type is a DocumentManagerMode is activated, and that mode's
' helper for the section id is passed to RunWorkflowActivity with callbacks. The failed callback
' sets a captured flag that decides the returned Boolean.
Imports System.Threading
Imports SolbeLia.ObveVik.Profile
Imports SolbeLia.Library.Application

Namespace SolbeLia.ObveVik

Partial Public Class Application


    Public Function ExecuteWorkflowActivity(token As CancellationToken, activityName As String, parameters As Dictionary(Of String, Object)) As Boolean

        ' Find activity to run.
        '
        Dim activityConfiguration = Me.Profile.Root.ActivitySections.FirstOrDefault(Function(a) a.Name = activityName)
        ' An unknown activity name is reported and returns False before any mode is changed.
        If activityConfiguration Is Nothing Then
            Me.SubmitError(Me, "Activity {0} not found in profile configuration.", activityName)
            Return False
        End If

        Dim exceptionOccured = False

        SubmitInfo(Me, "Activating DocumentManagerMode to run workflow activity {0}.", activityName)
        ActivateMode(AvailableModes.FirstOrDefault(Function(a) GetType(DocumentManagerMode).IsAssignableFrom(a.ModeType)))

        ' The cast relies on the activation above having left a DocumentManagerMode active.
        Dim mode = DirectCast(ActiveMode, DocumentManagerMode)

        Dim helper As ActivityHelper = mode.Activities.Item(activityConfiguration.Id)

        Dim createdByFeature = activityConfiguration.CreatedByFeature

        Dim started = Sub()
                      End Sub
        Dim completed = Sub(workflowResult As Boolean, message As String, returnValue As Object)
                            If token.IsCancellationRequested Then
                                Me.SubmitInfo(Me, "Application workflow was cancelled.", Me)
                            Else
                                Me.SubmitInfo(Me, "Application workflow completed.")
                            End If
                        End Sub
        Dim finished = Sub()
                       End Sub
        Dim failed = Sub(ex As Exception)
                         Me.SubmitError(Me, "Unhandled exception occured in activity: " & vbCrLf & ex.ToString())
                         exceptionOccured = True
                     End Sub

        mode.RunWorkflowActivity(helper, createdByFeature, parameters,
                                 started, completed, finished, failed,
                                 token, False, CancellationToken.None)
        ' The flag is read as soon as RunWorkflowActivity returns, so it reflects only failures
        ' reported before then.
        Return Not exceptionOccured
    End Function

End Class

End Namespace

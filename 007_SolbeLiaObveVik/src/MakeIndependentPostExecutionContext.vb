Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The context of the steps that run on the saved copies: copy-variable steps that are not
    ''' post-process steps restore the values stored from the originals; every other step runs as
    ''' it is.
    ''' </summary>
    Public Class MakeIndependentPostExecutionContext
        Inherits MakeIndependentPreExecutioncontext

        Friend Sub New(ByVal parent As CustomActionExecutionContext, selectionItems As IEnumerable(Of Item), files As IEnumerable(Of MakeIndependentMode.ModelData))
            MyBase.New(parent, selectionItems, files)
        End Sub

        Friend Overrides Function CreateSteps(stepDefinitions As IEnumerable(Of CustomActionStepSection)) As IEnumerable(Of CustomActionStep)
            Dim result As New List(Of CustomActionStep)
            For Each s In stepDefinitions
                Dim copyStep = TryCast(s, CopyVariableValueActionStepSection)
                If copyStep IsNot Nothing AndAlso Not copyStep.RunAsPostProcessStep Then
                    result.Add(New RestoreVariableValueCustomActionStep(copyStep))
                Else
                    result.Add(CustomActionStep.Create(s))
                End If
            Next
            Return result
        End Function

    End Class

End Namespace

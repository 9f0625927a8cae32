' Shared base for the stack activities. It gets the ObveVik object from the workflow context and
' skips execution when that object reports cancellation. It also adds a Validate step to metadata
' caching and reaches services through that object's application. Each derived activity shown
' repeats the same cancellation check in its own Execute override and then calls this Execute.
Imports System.Activities
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities

    Public MustInherit Class ObveVikActivityBase
        Inherits Api.ActivityBase

        Protected Function GetObveVik(context As NativeActivityContext) As ObveVikImplementation
            ' DirectCast throws InvalidCastException when ObveVik holds another type. Nothing
            ' passes through.
            Return DirectCast(MyBase.ObveVik.Get(context), ObveVikImplementation)
        End Function

        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim implementation = GetObveVik(context)
            ' When there is no implementation, the base Execute still runs; it is skipped only
            ' when an implementation exists and reports cancellation.
            If implementation Is Nothing OrElse
                Not implementation.IsCancellationRequested Then

                MyBase.Execute(context)
            End If
        End Sub

        Protected Overrides Sub OnCompleted(context As NativeActivityContext)
            MyBase.OnCompleted(context)
        End Sub

        Protected Overrides Sub OnCompleted(context As NativeActivityContext, activity As ActivityInstance)
            MyBase.OnCompleted(context, activity)
        End Sub

        Protected Overrides Sub OnCompleted(context As NativeActivityContext,
                                            activity As ActivityInstance,
                                            result As IDictionary(Of String, Object))

            MyBase.OnCompleted(context, activity, result)
        End Sub

        Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
            MyBase.CacheMetadata(metadata)

            ' Validate runs after the base has cached its metadata, so derived classes add their
            ' checks by overriding Validate rather than CacheMetadata.
            Validate(metadata)
        End Sub

        ''' <summary>
        ''' Empty by default, so an activity with nothing to check needs no override.
        ''' </summary>
        Protected Overridable Sub Validate(metadata As NativeActivityMetadata)
        End Sub

        ''' <summary>
        ''' The lookup goes through the implementation's DocumentManagerMode and then its
        ''' Application; T must be a reference type.
        ''' </summary>
        Public Function GetService(Of T As Class)(context As NativeActivityContext) As T
            ' Needs a ObveVik implementation. There is no Nothing check here.
            Return GetObveVik(context).DocumentManagerMode.Application.
                                           GetService(Of T)()
        End Function

    End Class

End Namespace

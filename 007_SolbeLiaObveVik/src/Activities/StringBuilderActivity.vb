' Builds a string by seeding an Api.StringBuilder with the incoming Value and optionally passing
' it to the BuildValue handler. When the build finishes, the result is written back to Value. The
' builder is kept in an implementation variable, so each activity instance keeps its own builder
' from Execute through completion. Subclasses can change the final string by overriding
' GetBuilderValue.
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities
	Public Class StringBuilderActivity
		Inherits ObveVikActivityBase

#Region "Properties"

		<Category("Input / Output")>
		<Description("Sets / returns the value of this operation.")>
		Public Property Value As InOutArgument(Of String)

		<Browsable(False)>
		Public Property BuildValue As StringBuilderDelegate
#End Region

#Region "Cache metadata"

		Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
			MyBase.CacheMetadata(metadata)

			' The variable has to be registered here; otherwise _builder.Get and _builder.Set fail
			' at run time.
			metadata.AddImplementationVariable(_builder)
		End Sub

#End Region

#Region "Execute"

        Private _builder As Variable(Of Api.StringBuilder) = New Variable(Of Api.StringBuilder)()

		Protected Overrides Sub Execute(context As NativeActivityContext)

			Dim cw = GetObveVik(context)
			' Cancellation is checked on the object returned by GetObveVik, and a null object does
			' not stop execution.
			If cw IsNot Nothing AndAlso cw.IsCancellationRequested Then
				Return
			End If

			MyBase.Execute(context)

			If Not IsEnabled.Get(context) Then
				OnCompleted(context)
				Return
			End If

			Dim v = Value.Get(context)
			Dim builder = New Api.StringBuilder(v)
			_builder.Set(context, builder)

			' Without a handler, the builder goes straight to completion, so Value is set to the
			' seed text as the builder renders it.
			If BuildValue Is Nothing Then
				StringBuilderCompleted(context, Nothing, Nothing)

			Else
				Dim arguments = New Dictionary(Of String, Object)()
				arguments.Add("StringBuilder", builder)

				' The key "StringBuilder" binds to the StringBuilder argument of
				' StringBuilderDelegate.
				context.ScheduleDelegate(BuildValue, arguments, AddressOf StringBuilderCompleted)
			End If
		End Sub

#End Region

#Region "Completed"

		Protected Overridable Sub StringBuilderCompleted(context As NativeActivityContext, instance As ActivityInstance, result As IDictionary(Of String, Object))

			' The value is read from the stored variable rather than from the result dictionary,
			' which is why the callback parameters go unused.
			Value.Set(context, getBuilderValue(context))

			OnCompleted(context)
		End Sub

#End Region

#Region "Create output"

		''' <summary>
		''' Called from StringBuilderCompleted.
		''' Overriding method should call the _builder string method and return built string.
		''' </summary>
		''' <returns></returns>
		Protected Overridable Function GetBuilderValue(context As NativeActivityContext) As String

			Return _builder.Get(context).ToString()
		End Function

#End Region

	End Class
End Namespace

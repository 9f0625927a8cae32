' Walks a document's bill of materials one step at a time and runs the workflow handler for each
' kind of step. Execute starts InternalExportComponent. On its first call that method builds a
' DocumentEnumerator and keeps it in an implementation variable. Each later call moves the
' enumerator one step and either schedules the matching delegate or calls itself again at once. A
' scheduled delegate names InternalExportComponent as its completion callback, so the walk resumes
' there. A Skip output from a start handler is fed into the next MoveNext, unless TopLevelOnly
' decides the skip.
Imports System.Activities
Imports System.Activities.Expressions
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Activities

Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities

	''' <summary>
	''' Delegate with a document input and a flag telling whether that document was already open.
	''' </summary>
	Public Class OpenDocumentDelegate
		Inherits ActivityDelegate

		''' <summary>
		''' Only the flag argument is created here, so Document stays Nothing until something
		''' assigns it.
		''' </summary>
		Public Sub New()
			DocumentWasAlreadyOpen = New DelegateInArgument(Of Boolean)()
		End Sub

		Public Property Document As DelegateInArgument(Of IDocument)

		Public Property DocumentWasAlreadyOpen As DelegateInArgument(Of Boolean)
	End Class

	''' <summary>
	''' Runs as a native activity because it must schedule child delegates and resume after each
	''' one.
	''' </summary>
	<ActivityGroup("Read Document Structure")>
	Public Class ReadBom
		Inherits ObveVikActivityBase

		''' <summary>
		''' If set to True, reads only the topmost level in the root document.
		''' </summary>
		<Category("Behavior")>
		<Description("If set to True, reads only the topmost level in the root document.")>
		Public Property TopLevelOnly As InArgument(Of Boolean) = New VisualBasicValue(Of Boolean)("False")

		''' <summary>
		''' If set to True, includes suppresed components in the result.
		''' </summary>
		<Category("Behavior")>
		<Description("If set to True, includes suppresed components in the result.")>
		Public Property IncludeSuppressedComponents As InArgument(Of Boolean) = New Literal(Of Boolean)(False)

		''' <summary>
		''' Handed to the DocumentEnumerator once, when it is created on the first step.
		''' </summary>
		<Category("Behavior")>
		<Description("If set to True, skips over already visited documents to increase performance.")>
		Public Property SkipVisitedSubAssemblies As InArgument(Of Boolean) = New Literal(Of Boolean)(True)

		''' <summary>
		''' Feature level to read cut list items. Defaults to CutListReadMode.Document
		''' </summary>
		<Category("Behavior")>
		<Description("Feature level to read cut list items. Defaults to CutListReadMode.Document")>
		Public Property CutListMode As InArgument(Of CutListReadMode) = New Literal(Of CutListReadMode)(CutListReadMode.Document)

		''' <summary>
		''' Skip components with exclude from bom set
		''' </summary>
		<Category("Behavior")>
		<Description("Skip components with exclude from bom set")>
		Public Property SkipExcludeFromBomComponents As InArgument(Of Boolean) = New Literal(Of Boolean)(False)

		''' <summary>
		''' Root document from which to start reading.
		''' </summary>
		<Category("Input")>
		<Description("Root document from which to start reading.")>
		<RequiredArgument()>
		Public Property Document As InArgument(Of IDocument) = New VisualBasicValue(Of IDocument)("Document")

		''' <summary>
		''' Scheduled for each Component step, with the enumerator's current parent and child rows.
		''' </summary>
		<Browsable(False)>
		Public Property ForEachComponent As ChildRowDelegate

		''' <summary>
		''' Scheduled with the root row under the key "BomRow"; its Skip output, if any, is passed
		''' to the next MoveNext.
		''' </summary>
		<Browsable(False)>
		Public Property StartMainAssembly As StartBomRowDelegate

		''' <summary>
		''' Same as StartMainAssembly, but for each sub-assembly; with TopLevelOnly the skip
		''' decision for nested assemblies ignores this handler's output.
		''' </summary>
		<Browsable(False)>
		Public Property StartSubAssembly As StartBomRowDelegate

		<Browsable(False)>
		Public Property EndSubAssembly As BomRowDelegate

		<Browsable(False)>
		Public Property EndMainAssembly As BomRowDelegate

		''' <summary>
		''' Holds the walk's position between delegate callbacks; Nothing until the first call of
		''' InternalExportComponent.
		''' </summary>
		Private _enumerator As New Variable(Of DocumentEnumerator)

		''' <summary>
		''' Holds the root row set when the enumerator is created.
		''' </summary>
		Private _bom As New Variable(Of BomRow)

		''' <summary>
		''' Both variables must be declared here, because the runtime only lets an activity Get or
		''' Set variables declared in its metadata, and this keeps them private to each activity
		''' instance.
		''' </summary>
		Protected Overrides Sub CacheMetadata(ByVal metadata As NativeActivityMetadata)
			MyBase.CacheMetadata(metadata)
			metadata.AddImplementationVariable(Me._enumerator)
			metadata.AddImplementationVariable(Me._bom)
		End Sub

		Protected Overrides Sub Execute(context As NativeActivityContext)
			Dim t As ObveVikImplementation = GetObveVik(context)
			' A pending cancellation ends Execute before any reading starts.
			If t IsNot Nothing AndAlso t.IsCancellationRequested Then
				Exit Sub
			End If

			MyBase.Execute(context)
			If Not IsEnabled.[Get](context) Then
				MyBase.OnCompleted(context)
				Return
			End If

			' Starts the walk with no parent instance and no handler output.
			InternalExportComponent(context, Nothing, Nothing)
		End Sub

		''' <summary>
		''' Both the first step and the completion callback of every scheduled delegate. Each call
		''' advances the walk by exactly one enumerator step.
		''' </summary>
		Private Sub InternalExportComponent(ByVal context As NativeActivityContext,
											ByVal instance As ActivityInstance,
											ByVal previousResult As IDictionary(Of String, Object))
			Dim implementation As ObveVikImplementation = GetObveVik(context)
			If implementation IsNot Nothing AndAlso implementation.IsCancellationRequested Then
				MyBase.OnCompleted(context, instance)
				Return
			End If

			' A missing enumerator means this is the first call, so the root row and enumerator
			' are built here.
			Dim enumerator As DocumentEnumerator = Me._enumerator.Get(context)
			If enumerator Is Nothing Then
				' Initialize
				Dim root As DocumentReference = Nothing

				If root Is Nothing Then
					' The bound IDocument must be a DocumentReference, since CType throws
					' InvalidCastException for any other implementation.
					root = CType(Me.Document.[Get](context), DocumentReference)
				End If

				Dim mode As CutListReadMode = Me.CutListMode.Get(context)

				Dim rootBom As BomRow

				If root Is Nothing Then
					' Without a document, the root row comes from the implementation rather than a
					' file.
					rootBom = implementation.CreateRootRow()
				Else
					root.Read(Nothing, False)
					' Reads the document first, then resolves a reference to its active
					' configuration and reads that, so the walk starts from the active
					' configuration.
					Dim configurationReference = root.DocumentReferences.GetReference(root.FileName, root.Document.ActiveConfigurationName, Nothing, False)
					configurationReference.Read(Nothing, False)
					rootBom = New BomRow(implementation.DocumentManagerMode, configurationReference, Nothing)
				End If

				If rootBom IsNot Nothing Then

					Me._bom.[Set](context, rootBom)

					' All options except TopLevelOnly are fixed here; TopLevelOnly is read again
					' on every step.
					enumerator = New DocumentEnumerator(implementation, rootBom,
														   Me.TopLevelOnly.Get(context),
														   Me.IncludeSuppressedComponents.Get(context),
														   Me.SkipVisitedSubAssemblies.Get(context),
														   mode,
														   Me.SkipExcludeFromBomComponents.Get(context))
					Me._enumerator.[Set](context, enumerator)

				Else
					Exit Sub
				End If
			End If


			Dim skipCurrentAssembly = False

			' Current is the step handled by the previous call. With TopLevelOnly, a sub-assembly
			' whose parent is not the root is skipped on the next move, so only direct children of
			' the root are expanded.
			If Me.TopLevelOnly.Get(context) And enumerator.Current IsNot Nothing Then

				Select Case enumerator.Current.Type
					Case DocumentEnumerator.DocumentEnumeratorResultType.StartSubAssembly
						' Assemblies whose parent is the root are still entered, so their start
						' and end steps still reach the handlers.
						If enumerator.Current.ParentRow IsNot enumerator.Root Then
							skipCurrentAssembly = True
						End If

					Case DocumentEnumerator.DocumentEnumeratorResultType.Cancelled
						MyBase.OnCompleted(context, instance)
						Exit Sub

					Case Else

				End Select

			ElseIf previousResult IsNot Nothing AndAlso previousResult.ContainsKey("Skip") Then
				' previousResult holds the finished delegate's out arguments by name, so "Skip"
				' appears only when the handler exposed a Skip output.
				skipCurrentAssembly = CBool(previousResult("Skip"))

			Else
				skipCurrentAssembly = False

			End If

			' False from MoveNext means the walk is finished, and the activity completes.
			If enumerator.MoveNext(skipCurrentAssembly) Then
				Select Case enumerator.Current.Type
					Case DocumentEnumerator.DocumentEnumeratorResultType.Cancelled
						MyBase.OnCompleted(context, instance)
						Exit Sub

					Case DocumentEnumerator.DocumentEnumeratorResultType.StartMainAssembly
						' With no handler attached, the step is passed over and the next step runs
						' immediately in the same call chain.
						If Me.StartMainAssembly Is Nothing OrElse Me.StartMainAssembly.Handler Is Nothing Then
							InternalExportComponent(context, instance, Nothing)
						Else
							Dim dic As New Dictionary(Of String, Object)
							' Dictionary keys must match the delegate's argument property names
							' for the runtime to bind them.
							dic("BomRow") = enumerator.Current.ParentRow
							context.ScheduleDelegate(Me.StartMainAssembly, dic, AddressOf InternalExportComponent)
						End If
						Exit Select

					Case DocumentEnumerator.DocumentEnumeratorResultType.StartSubAssembly
						If Me.StartSubAssembly Is Nothing OrElse Me.StartSubAssembly.Handler Is Nothing Then
							InternalExportComponent(context, instance, Nothing)
						Else
							Dim dic As New Dictionary(Of String, Object)
							dic("BomRow") = enumerator.Current.ParentRow
							context.ScheduleDelegate(Me.StartSubAssembly, dic, AddressOf InternalExportComponent)
						End If
						Exit Select

					Case DocumentEnumerator.DocumentEnumeratorResultType.EndSubAssembly
						If Me.EndSubAssembly Is Nothing OrElse Me.EndSubAssembly.Handler Is Nothing Then
							InternalExportComponent(context, instance, Nothing)
						Else
							Dim dic As New Dictionary(Of String, Object)
							dic("BomRow") = enumerator.Current.ParentRow
							context.ScheduleDelegate(Me.EndSubAssembly, dic, AddressOf InternalExportComponent)
						End If
						Exit Select

					Case DocumentEnumerator.DocumentEnumeratorResultType.EndMainAssembly
						If Me.EndMainAssembly Is Nothing OrElse Me.EndMainAssembly.Handler Is Nothing Then
							InternalExportComponent(context, instance, Nothing)
						Else
							Dim dic As New Dictionary(Of String, Object)
							dic("BomRow") = enumerator.Current.ParentRow
							context.ScheduleDelegate(Me.EndMainAssembly, dic, AddressOf InternalExportComponent)
						End If
						Exit Select

					Case DocumentEnumerator.DocumentEnumeratorResultType.Component
						If Me.ForEachComponent Is Nothing OrElse Me.ForEachComponent.Handler Is Nothing Then
							InternalExportComponent(context, instance, Nothing)
						Else
							Dim dic As New Dictionary(Of String, Object)
							' Component steps carry both rows, matching the two inputs of
							' ChildRowDelegate.
							dic("ParentRow") = enumerator.Current.ParentRow
							dic("ChildRow") = enumerator.Current.ChildRow
							context.ScheduleDelegate(Me.ForEachComponent, dic, AddressOf InternalExportComponent)
						End If
						Exit Select

				End Select
			Else
				MyBase.OnCompleted(context, instance)
			End If

		End Sub

	End Class

	''' <summary>
	''' Delegate taking one BOM row, used for the end-of-assembly steps.
	''' </summary>
	Public Class BomRowDelegate
		Inherits ActivityDelegate

		Public Property BomRow As DelegateInArgument(Of IBomRow)
	End Class

	''' <summary>
	''' Adds a Skip output, which ReadBom reads back as "Skip" to decide whether to enter the
	''' assembly.
	''' </summary>
	Public Class StartBomRowDelegate
		Inherits BomRowDelegate

		Public Property Skip As DelegateOutArgument(Of Boolean)
	End Class

	''' <summary>
	''' Delegate receiving a component row together with the row of the assembly that holds it.
	''' </summary>
	Public Class ChildRowDelegate
		Inherits ActivityDelegate

		Public Property ParentRow As DelegateInArgument(Of IBomRow)

		Public Property ChildRow As DelegateInArgument(Of IBomRow)
	End Class


End Namespace

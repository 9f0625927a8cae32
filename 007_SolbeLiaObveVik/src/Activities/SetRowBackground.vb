Imports System.Activities
Imports System.ComponentModel
Imports System.Windows.Media
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities


	<ActivityGroup("Table Items")>
	Public Class SetRowBackground : Inherits ObveVikActivityBase

		<Category("Input")> _
		<Description("Item whose row color is to be set.")> _
		Public Property Item As InArgument(Of IItem) = New Microsoft.VisualBasic.Activities.VisualBasicValue(Of IItem)("Item")

		<Category("Input")> _
		<Description("Color to set.")> _
		Public Property BackgroundBrush As InArgument(Of Brush) = New Microsoft.VisualBasic.Activities.VisualBasicValue(Of System.Windows.Media.Brush)("System.Windows.Media.Brushes.White")

		Protected Overrides Sub Execute(context As NativeActivityContext)
			Dim obveVikInstance As ObveVikImplementation = GetObveVik(context)
			' Abort early if we are no longer running...
			If obveVikInstance Is Nothing OrElse obveVikInstance.IsCancellationRequested Then Exit Sub
			' Otherwise allow this asynchronous activity to run until it's supposed to stop...
			MyBase.Execute(context)
			' Cannot take an in argument directly.  Must call .Get(context) method
			If Not IsEnabled.Get(context) Then
				' Don't do any work...
				OnCompleted(context)
				' OnCompleted has already run above, and exiting here keeps it from running a
				' second time.
				Exit Sub
			End If
			' DirectCast throws if the item is not a SolbeLia.ObveVik.Item.
			Dim currentItem As SolbeLia.ObveVik.Item = DirectCast(Item.Get(context), SolbeLia.ObveVik.Item)
			If Not currentItem Is Nothing Then
				' The table must likewise be an ItemGridPresenter or the cast throws.
				Dim itemTable As ObveVik.ItemGridPresenter = DirectCast(obveVikInstance.CurrentItemTable, ObveVik.ItemGridPresenter)
				If Not itemTable Is Nothing Then
					itemTable.SetRowBackground(currentItem, BackgroundBrush.Get(context))
				End If
			End If
			' This is also reached when the item or table is missing, so the workflow carries on
			' without colouring anything.
			OnCompleted(context)
		End Sub

	End Class

End Namespace

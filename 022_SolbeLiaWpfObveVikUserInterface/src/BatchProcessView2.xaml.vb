' Shows a batch-process presenter and scrolls each step into view as it runs. Presenter is stored
' in DataContext, so assigning it raises DataContextChanged, which subscribes one handler to the
' step started, completed and failed events; that handler brings the step's item container into
' view.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.ObveVik

<SolbeLia.Interfaces.Application.Represents(GetType(BatchProcessPresenter)),
SolbeLia.Interfaces.Application.Theme("Light"),
SolbeLia.Interfaces.Application.Theme("Dark")>
Public Class BatchProcessView2
	Implements SolbeLia.Interfaces.Application.IView

	Public Sub New()

		' This call is required by the designer.
		InitializeComponent()

	End Sub

	Private Sub PrintModeProcessStateView2_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
		Dim p = TryCast(Presenter, BatchProcessPresenter)
		If p IsNot Nothing Then
			AddHandler p.StepCompleted, AddressOf EnsureBatchItemIsVisible
			AddHandler p.StepStarted, AddressOf EnsureBatchItemIsVisible
			AddHandler p.StepFailed, AddressOf EnsureBatchItemIsVisible
		End If
	End Sub

	Private Sub EnsureBatchItemIsVisible(sender As Object, e As BatchProcessStepPresenterEventArgs)
		' ContainerFromItem returns Nothing when no container has been generated for the step's
		' presenter, and in that case nothing scrolls.
		Dim generator = TryCast(BatchItemsControl.ItemContainerGenerator.ContainerFromItem(e.StepPresenter), FrameworkElement)
		If generator IsNot Nothing Then
			generator.BringIntoView()
		End If
	End Sub

	Public Property Presenter As SolbeLia.Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
		Get
			Return DataContext
		End Get
		Set(value As Interfaces.Application.IPresenter)
			DataContext = value
		End Set
	End Property
End Class

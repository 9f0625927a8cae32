' WPF view for a batch run that stores its presenter in DataContext and, when that presenter is a
' BatchProcessPresenter, scrolls the item for a step into view each time that step starts,
' completes or fails.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup

<Represents(GetType(BatchProcessPresenter))> _
   Public Class BatchProcessView
       Implements IView

#Region "PresenterData Property (IView)"

       Public Property Presenter As IPresenter Implements IView.Presenter
           Get
               Return DirectCast(Me.DataContext, IPresenter)
           End Get
           Set(value As IPresenter)
			Me.DataContext = value
		End Set
       End Property

#End Region

	Public Sub New()
		' This call is required by the designer.
		InitializeComponent()
	End Sub

       Private Sub PrintModeProcessStateView2_DataContextChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
        ' TryCast gives Nothing for any other presenter type or a cleared DataContext, and then no
        ' handlers are attached.
        Dim batchProcessPresenter As BatchProcessPresenter = TryCast(Me.Presenter, BatchProcessPresenter)

        If batchProcessPresenter IsNot Nothing Then
	        AddHandler batchProcessPresenter.StepCompleted, AddressOf Me.EnsureBatchItemIsVisible
               AddHandler batchProcessPresenter.StepStarted, AddressOf Me.EnsureBatchItemIsVisible
               AddHandler batchProcessPresenter.StepFailed, AddressOf Me.EnsureBatchItemIsVisible
        End If
       End Sub

       Private Sub EnsureBatchItemIsVisible(sender As Object, e As BatchProcessStepPresenterEventArgs)
           ' ContainerFromItem returns Nothing while no container has been generated for this step
           ' presenter, for example an item not yet realised, so the scroll is then skipped.
           Dim frameworkElement As FrameworkElement = TryCast(Me.BatchItemsControl.ItemContainerGenerator.ContainerFromItem(e.StepPresenter), FrameworkElement)

           If frameworkElement IsNot Nothing Then
               frameworkElement.BringIntoView()
           End If
       End Sub
   End Class

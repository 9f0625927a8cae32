' WPF view that stores its presenter in DataContext, so the markup's bindings read from the
' presenter passed to the setter.
Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.Settings
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Common
Imports SolbeLia.Wpf.ObveVik.Icons.Autono
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Windows.Markup
Imports SolbeLia.Library.Settings

<Represents(GetType(BatchProcessStepPresenter))> _
   Public Class BatchProcessStepView
       Implements IView

#Region "Presenter Property (IView)"
       Public Property Presenter As IPresenter Implements IView.Presenter
           Get
			' DirectCast passes Nothing through unchanged but throws if the DataContext holds an
			' object that is not an IPresenter.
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

End Class

' Three code-behind views, each tagged with its presenter type through the Represents attribute.
' Each keeps its presenter in DataContext, so the XAML bindings resolve against that presenter.
Imports System.Windows.Controls
Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application

<Represents(GetType(WorkerHomeModePresenter), "WorkerApplication")>
Public Class WorkerHomeModeView
   Inherits UserControl
   Implements IView

   Public Overloads Property Presenter As IPresenter Implements IView.Presenter
      Get
         ' Implicit conversion from Object: this throws InvalidCastException if DataContext holds
         ' something that is not an IPresenter.
         Return DataContext
      End Get
      Set(value As IPresenter)
         DataContext = value
      End Set
   End Property
End Class

<Represents(GetType(AutomateWorksHomeModePresenter))>
Public Class HomeModeView
   Inherits UserControl
   Implements IView

   Public Overloads Property Presenter As IPresenter Implements IView.Presenter
      Get
         Return DataContext
      End Get
      Set(value As IPresenter)
         DataContext = value
      End Set
   End Property
End Class

<Represents(GetType(AvailableUpdatePresenter))>
Public Class AvailableUpdateView
   Inherits UserControl
   Implements IView

   Public Overloads Property Presenter As IPresenter Implements IView.Presenter
      Get
         ' TryCast returns Nothing here when DataContext is not an IPresenter, where the other
         ' views' conversion would throw.
         Return TryCast(DataContext, IPresenter)
      End Get
      Set(value As IPresenter)
         DataContext = value
      End Set
   End Property
End Class

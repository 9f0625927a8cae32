' View registered for IParameterPresenter; assigning Presenter sets the DataContext that the XAML
' bindings read.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.ObveVik.CopySettings.Parameters

<Represents(GetType(IParameterPresenter))>
Public Class ParameterView
  Implements IView

  Public Property Presenter As IPresenter Implements IView.Presenter
    Get
      Return DataContext
    End Get
    Set
      DataContext = Value
    End Set
  End Property
End Class

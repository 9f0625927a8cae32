' View registered for the presenter interface named in the Represents attribute; Presenter is
' stored as the DataContext so the XAML bindings reach it.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.ObveVik.CopySettings.LibraryComponentRules
Imports SolbeLia.Interfaces.ObveVik.CopySettings.NumberGenerators

<Represents(GetType(IParameterRulePrsenter))>
Public Class ParameterRulePresenter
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

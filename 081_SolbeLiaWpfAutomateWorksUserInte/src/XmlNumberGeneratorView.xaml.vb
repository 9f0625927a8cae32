' View registered for IXmlNumberGeneratorPresenter; the Presenter property forwards to
' DataContext, which is what the XAML bindings read.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.ObveVik.CopySettings.NumberGenerators

<Represents(GetType(IXmlNumberGeneratorPresenter))>
Public Class XmlNumberGeneratorView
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

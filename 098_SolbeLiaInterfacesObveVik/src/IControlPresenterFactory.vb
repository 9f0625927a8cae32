' Builds a presenter for a control from its XML definition element.
Imports System.Xml.Linq

Public Interface IControlPresenterFactory
    Function CreatePresenter(definition As XElement) As Application.IPresenter
End Interface

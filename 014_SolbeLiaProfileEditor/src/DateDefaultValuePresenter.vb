''' <summary>
''' Wraps a DateDefaultValue as a presenter. The Friend constructor creates a new one bound to a
''' given section, and the public one adopts an existing instance. CreatePresenter hands out a date
''' editor over this presenter for the given parent.
''' </summary>
Public Class DateDefaultValuePresenter
  Inherits DefaultValueTypePresenter (Of SolbeLia.ObveVik.DateDefaultValue)

  Friend Sub New(serviceContainer As SolbeLia.Interfaces.Application.IServiceContainer, section As SolbeLia.ObveVik.DefaultValueBaseSection)
    MyBase.New(serviceContainer, New ObveVik.DateDefaultValue(section))
  End Sub

  Public Sub New(serviceContainer As SolbeLia.Interfaces.Application.IServiceContainer, type As ObveVik.DateDefaultValue)
    MyBase.New(serviceContainer, type)
  End Sub


  Friend Overrides Function CreatePresenter(parent As Library.PresenterBase) As SolbeLia.Interfaces.Application.IPresenter
    Return New DateDefaultValueEditorPresenter(Me, parent)
  End Function
End Class

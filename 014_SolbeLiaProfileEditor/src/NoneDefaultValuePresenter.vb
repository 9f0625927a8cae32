''' <summary>
''' Presenter for a NoneDefaultValue, either created new for a given section or wrapping an existing
''' one. CreatePresenter supplies the matching editor, which has no fields of its own, for the given
''' parent.
''' </summary>
Public Class NoneDefaultValuePresenter
  Inherits DefaultValueTypePresenter (Of SolbeLia.ObveVik.NoneDefaultValue)

  Friend Sub New(serviceContainer As SolbeLia.Interfaces.Application.IServiceContainer, section As SolbeLia.ObveVik.DefaultValueBaseSection)
    MyBase.New(serviceContainer, New ObveVik.NoneDefaultValue(section))
  End Sub

  Public Sub New(serviceContainer As SolbeLia.Interfaces.Application.IServiceContainer, type As ObveVik.NoneDefaultValue)
    MyBase.New(serviceContainer, type)
  End Sub


  Friend Overrides Function CreatePresenter(parent As Library.PresenterBase) As SolbeLia.Interfaces.Application.IPresenter
    Return New NoneDefaultValueEditorPresenter(Me, parent)
  End Function
End Class

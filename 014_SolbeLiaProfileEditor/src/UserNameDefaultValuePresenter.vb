''' <summary>
''' Presenter around a UserNameDefaultValue, which it either creates for the given section or
''' receives ready-made. CreatePresenter returns a UserNameDefaultValueEditorPresenter over it for
''' the given parent.
''' </summary>
Public Class UserNameDefaultValuePresenter
  Inherits DefaultValueTypePresenter (Of SolbeLia.ObveVik.UserNameDefaultValue)

  Friend Sub New(serviceContainer As SolbeLia.Interfaces.Application.IServiceContainer, section As SolbeLia.ObveVik.DefaultValueBaseSection)
    MyBase.New(serviceContainer, New ObveVik.UserNameDefaultValue(section))
  End Sub

  Public Sub New(serviceContainer As SolbeLia.Interfaces.Application.IServiceContainer, type As ObveVik.UserNameDefaultValue)
    MyBase.New(serviceContainer, type)
  End Sub


  Friend Overrides Function CreatePresenter(parent As Library.PresenterBase) As SolbeLia.Interfaces.Application.IPresenter
    Return New UserNameDefaultValueEditorPresenter(Me, parent)
  End Function
End Class

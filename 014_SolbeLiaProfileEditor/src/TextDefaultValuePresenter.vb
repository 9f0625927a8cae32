''' <summary>
''' Presenter for a TextDefaultValue. One constructor makes a fresh value tied to the supplied
''' section, and the other adopts an existing one. CreatePresenter builds the text editor for the
''' given parent.
''' </summary>
Public Class TextDefaultValuePresenter
  Inherits DefaultValueTypePresenter (Of SolbeLia.ObveVik.TextDefaultValue)

  Friend Sub New(serviceContainer As SolbeLia.Interfaces.Application.IServiceContainer, section As SolbeLia.ObveVik.DefaultValueBaseSection)
    MyBase.New(serviceContainer, New ObveVik.TextDefaultValue(section))
  End Sub

  Public Sub New(serviceContainer As SolbeLia.Interfaces.Application.IServiceContainer, type As ObveVik.TextDefaultValue)
    MyBase.New(serviceContainer, type)
  End Sub


  Friend Overrides Function CreatePresenter(parent As Library.PresenterBase) As SolbeLia.Interfaces.Application.IPresenter
    Return New TextDefaultValueEditorPresenter(Me, parent)
  End Function

End Class

''' <summary>
''' Presenter for a DocumentExpressionDefaultValue. The Friend constructor creates a fresh value
''' attached to the given section, and the public one wraps an existing value. CreatePresenter
''' returns a DocumentExpressionDefaultValueEditorPresenter over this presenter for the given
''' parent.
''' </summary>
Public Class DocumentExpressionDefaultValuePresenter
  Inherits DefaultValueTypePresenter (Of SolbeLia.ObveVik.DocumentExpressionDefaultValue)

  Friend Sub New(serviceContainer As SolbeLia.Interfaces.Application.IServiceContainer, section As SolbeLia.ObveVik.DefaultValueBaseSection)
    MyBase.New(serviceContainer, New ObveVik.DocumentExpressionDefaultValue(section))
  End Sub

  Public Sub New(serviceContainer As SolbeLia.Interfaces.Application.IServiceContainer, type As ObveVik.DocumentExpressionDefaultValue)
    MyBase.New(serviceContainer, type)
  End Sub


  Friend Overrides Function CreatePresenter(parent As Library.PresenterBase) As SolbeLia.Interfaces.Application.IPresenter
    Return New DocumentExpressionDefaultValueEditorPresenter(Me, parent)
  End Function
End Class

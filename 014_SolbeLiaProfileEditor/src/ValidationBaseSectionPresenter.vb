' Generic base for validation section presenters that constrains the section to
' ValidationSectionBase and adds only a constructor.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik


Public Class ValidationBaseSectionPresenter (Of T As ValidationSectionBase)
  Inherits ProfileSectionPresenter (Of T)


  Public Sub New(serviceContainer As IServiceContainer, section As T)
    MyBase.New(serviceContainer, section)
  End Sub

End Class

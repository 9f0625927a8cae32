' Tree node for the activities section, relying entirely on the generic base presenter's
' behaviour.
Imports SolbeLia.ObveVik

Public Class ActivitiesSectionPresenter
  Inherits ProfileSectionPresenter(Of ActivitiesSection)

  Public Sub New(parent As ProfileSectionPresenter, section As ActivitiesSection)
    MyBase.New(parent, section)
  End Sub

End Class

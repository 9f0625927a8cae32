' Three containers for custom action references that differ only in their base class and in the
' XML element name that CreateElement produces. None of the three elements carries an Id
' attribute. Each constructor that takes a parent expects a CustomActionsSection.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class OnApplyCustomActionReferencesSection
  Inherits CustomActionReferencesSectionBase

  Public Sub New(parent As CustomActionsSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Public Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Public Sub New()
  End Sub

  Protected Overrides Function CreateElement() As XElement
    Return <cw:OnApplyCustomActionReferences/>
  End Function
End Class

Public Class CustomActionReferencesSection
  Inherits CustomActionReferencesSectionBase

  Public Sub New(parent As CustomActionsSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Public Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Public Sub New()
  End Sub

  Protected Overrides Function CreateElement() As XElement
    Return <cw:CustomActionReferencesSection/>
  End Function
End Class

''' <summary>
''' Derives from BatchProfileCustomActionReferencesSection rather than from
''' CustomActionReferencesSectionBase directly, so it inherits whatever that class adds.
''' </summary>
Public Class ForEachItemCustomActionReferencesSection
  Inherits BatchProfileCustomActionReferencesSection

  Public Sub New(parent As CustomActionsSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Public Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Public Sub New()
  End Sub

  Protected Overrides Function CreateElement() As XElement
    Return <cw:ForEachItemCustomActionReferences/>
  End Function
End Class
End Namespace

' Defines a mode that refers to the PropertiesModeSection it is based on and to an activity tagged
' "BatchCallback", both held as typed properties on its XML element. Every constructor is Friend,
' so instances are made only within this assembly.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class MakeIndependentModeSection
  Inherits ModeSection

  Friend Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Friend Sub New(parent As ModesSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Friend Sub New()
  End Sub

  ''' <summary>
  ''' The empty setter throws away any value, so this property always reads True.
  ''' </summary>
  Public Overrides Property ShowTableViewsByDefault As Boolean
    Get
      Return True
    End Get
    Set(value As Boolean)

    End Set
  End Property

  Protected Overrides Function CreateElement() As XElement
    Return <cw:MakeIndependentMode Id=<%= Guid.NewGuid.ToString %>/>
  End Function

  <PropertyCategory("GeneralProperties")>
  <IsProfileSectionReference()>
  Public Property BasedOnMode As PropertiesModeSection
    Get
      Return Me.TypedProperty(Of PropertiesModeSection)("BasedOnMode").TypedValue
    End Get
    Set(value As PropertiesModeSection)
      Me.TypedProperty(Of PropertiesModeSection)("BasedOnMode").TypedValue = value
    End Set
  End Property

  <PropertyCategory("Behavior")>
  <IsActivityReference("BatchCallback")>
  Public Property Activity As ActivitySection
    Get
      Return Me.TypedProperty(Of ActivitySection)("Activity").TypedValue
    End Get
    Set(value As ActivitySection)
      Me.TypedProperty(Of ActivitySection)("Activity").TypedValue = value
    End Set
  End Property

End Class
End Namespace

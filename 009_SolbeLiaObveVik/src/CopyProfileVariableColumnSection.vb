' A user-defined profile section that holds a reference to one variable section, kept as an
' attribute-backed XML element in the profile schema namespace. An instance is built from a parent
' and serialized data, from an existing element, or new with a freshly created element.
Imports System.ComponentModel
Imports System.Xml.Linq
Imports <xmlns:cw="http://schemas.vendor.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

  Public Class CopyProfileVariableColumnSection
    Inherits UserDefinedProfileSection

    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(ByVal e As XElement)
      MyBase.New(e)

      ' Elements loaded without an Id get a new GUID here. An existing Id is kept unchanged.
      If e.Attribute("Id") Is Nothing Then
        e.@Id = Guid.NewGuid.ToString()
      End If
    End Sub

    Public Sub New()
      MyBase.New()
    End Sub

    <IsProfileSectionReference>
    <Category("GeneralProperties")>
    Public Property Variable As VariableSection
      Get
        Return Me.TypedProperty(Of VariableSection)("Variable").TypedValue
      End Get
      Set(value As VariableSection)
        Me.TypedProperty(Of VariableSection)("Variable").TypedValue = value
      End Set
    End Property

    Protected Overrides Function CreateElement() As XElement
      ' New sections start with their own GUID Id, matching what the element constructor fills in
      ' for loaded ones.
      Return <cw:CopyProfileVariableColumn Id=<%= Guid.NewGuid.ToString() %>/>
    End Function

  End Class

End Namespace

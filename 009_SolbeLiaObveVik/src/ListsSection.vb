' Defines the built-in container for group keys and the user-defined group key section it holds,
' each backed by an element in the ObveVik profile namespace. The container detaches its element
' from any parent, then parses its GroupKey children. Each group key carries one editable Key
' string. The parameterless constructors add the section's own element to the element of its
' parent.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

  Public Class GroupKeysSection
    Inherits BuiltinProfileSection

    Friend Sub New()
      ' CType throws unless Parent is a DetachedXmlElementSection. If Parent is Nothing, the cast
      ' yields Nothing and reading Element then throws.
      CType(Me.Parent, DetachedXmlElementSection).Element.Add(Me.Element)
    End Sub


    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Protected Overrides Sub ParseLegacyData()
      ' Same detach step as in FileNamesSection: Remove would throw for an element with no parent.
      If Me.Element.Parent IsNot Nothing Then
        Me.Element.Remove()
      End If

      Me.ParseLegacyData(Of GroupKeySection)(Me.Element.<cw:GroupKey>, "Group keys", Nothing)

      MyBase.ParseLegacyData()
    End Sub

    Protected Overrides Function CreateElement() As XElement

      Dim x = <cw:GroupKeys>
              </cw:GroupKeys>

      Return x

    End Function

    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
      Get
        Return True
      End Get
    End Property
  End Class

  Public Class GroupKeySection
    Inherits UserDefinedProfileSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New()
      CType(Me.Parent, DetachedXmlElementSection).Element.Add(Me.Element)
    End Sub

    Friend Sub New(e As XElement)
      MyBase.New(e)

    End Sub

    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
      Get
        Return False
      End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
      Dim gks As XElement

      Dim gk = <cw:GroupKey Id=<%= Guid.NewGuid.ToString %>>
               </cw:GroupKey>

      gks = gk

      Return gks

    End Function

#Region "Editable Properties"

    <IsEditableProperty>
    Public Property Key As String
      Get
        ' Reads and writes go through the string key "Key".
        Return Me.Property("Key").Value
      End Get
      Set(value As String)
        Me.Property("Key").Value = value
      End Set
    End Property

#End Region


  End Class

End Namespace

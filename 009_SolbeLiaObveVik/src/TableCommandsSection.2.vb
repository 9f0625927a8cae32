Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

  ''' <summary>
  ''' Built-in container for table commands, stored as cw:Commands. Legacy child elements named
  ''' Command are converted into CommandSection instances.
  ''' </summary>
  Public Class TableCommandsSection
    Inherits BuiltinProfileSection

    Friend Sub New(ByVal e As XElement)
      MyBase.New(e)
    End Sub

    ''' <summary>
    ''' Creates a new instance of the class
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Notifies derived classes to convert any data from legacy versions of the profile
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ParseLegacyData()
      Dim elementName As XName = GetXmlNamespace(cw).GetName("Command")
      ' XNode.Remove throws on an element that has no parent, so the element is detached only when
      ' it is attached.
      If Me.Element.Parent IsNot Nothing Then
        Me.Element.Remove()
      End If
      ParseLegacyData(Of CommandSection)(Me.Element.Elements(elementName), "Table commands", Nothing)
      ' The base conversion runs last, after the child commands have been passed on.
      MyBase.ParseLegacyData()
    End Sub

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
      Return <cw:Commands/>
    End Function

  End Class
End Namespace

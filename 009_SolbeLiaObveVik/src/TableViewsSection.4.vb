Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

  ''' <summary>
  ''' Represents the section that holds table view definitions.
  ''' </summary>
  ''' <remarks></remarks>
  Public Class TableViewsSection
    Inherits BuiltinProfileSection

#Region "Constructors"

    ''' <summary>
    ''' Built-in container for table views, stored as cw:TableViews.
    ''' </summary>
    Friend Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Creates a new instance of the class and assigns a root element
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Friend Sub New(ByVal e As XElement)
      MyBase.New(e)
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Notifies derived classes to convert any data from legacy versions of the profile
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ParseLegacyData()
      ' Legacy children named TableView become ItemTableSection instances. Remove is guarded
      ' because it throws on an element with no parent.
      Dim elementName As XName = GetXmlNamespace(cw).GetName("TableView")
      If Me.Element.Parent IsNot Nothing Then
        Me.Element.Remove()
      End If
      ParseLegacyData(Of ItemTableSection)(Me.Element.Elements(elementName), "Table views", Nothing)
      ' The base conversion runs after the table views.
      MyBase.ParseLegacyData()
    End Sub

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
      Return <cw:TableViews/>
    End Function

    Public Overrides Function ToString() As String
      ' A mode whose DisplayName is "Drafting" gives "Drafting / Table Views". This needs a
      ' ModeSection among the ancestors.
      Return String.Format("{0} / Table Views", FindParent(Of ModeSection)().DisplayName)
    End Function

#End Region

  End Class
End Namespace

Imports SolbeLia.Interfaces.Application

''' <summary>
''' Base for number generator sections; the header is taken from the element's Name attribute when
''' the section is built.
''' </summary>
Public MustInherit Class NumberGeneratorSectionPresenterBase
  Inherits XmlElementSectionPresenter
#Region " Constructors "
  ''' <summary>
  ''' Initializes a new instance of the <see cref="NumberGeneratorSectionPresenterBase"/> class.
  ''' </summary>
  ''' <param name="parent">The parent.</param>
  ''' <remarks></remarks>
  Friend Sub New(parent As ProfileSectionPresenter)
    MyBase.New(parent)

    ' The element is registered with the profile's NumberGenerators before the header is read. A
    ' freshly created element has no Name attribute, so the header starts as Nothing.
    parent.Root.Profile.NumberGenerators.Add(Me.Element)

    ' Get initial name
    Me.Header = Me.Element.@Name
  End Sub

  ''' <summary>
  ''' Initializes a new instance of the <see cref="NumberGeneratorSectionPresenterBase"/> class.
  ''' </summary>
  ''' <param name="parent">The parent.</param>
  ''' <param name="e">The e.</param>
  ''' <remarks></remarks>
  Friend Sub New(ByVal parent As ProfileSectionPresenter, ByVal e As System.Xml.Linq.XElement)
    MyBase.New(parent, e)

    ' Get initial name
    Me.Header = e.@Name

  End Sub
#End Region ' Constructors

#Region " Overloaded Methods "

  Friend Overrides Function CreateContextMenu() As ProfileSectionContextMenuItem

    Dim root = MyBase.CreateContextMenu()

    ' Number generators can be deleted from their context menu.
    root.Children.Add(New DeleteSectionContextMenuItem(root))

    Return root
  End Function

  Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
    ' Every new generator starts with the same Id, so Id cannot tell two new generators apart.
    Return <cw:XmlNumberGenerator Id="TempId" xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
             </cw:XmlNumberGenerator>
  End Function

#End Region
End Class

''' <summary>
''' Base for interface element sections; concrete subclasses supply CreateElement.
''' </summary>
Public MustInherit Class UserInterfaceElementSectionPresenter
  Inherits XmlElementSectionPresenter

#Region " Constructors "
  ''' <summary>
  ''' Initializes a new instance of the <see cref="UserInterfaceElementSectionPresenter"/> class.
  ''' </summary>
  ''' <param name="parent">The parent.</param>
  ''' <remarks></remarks>
  Protected Sub New(parent As ProfileSectionPresenter)
    MyBase.New(parent)
  End Sub

  ''' <summary>
  ''' Initializes a new instance of the <see cref="UserInterfaceElementSectionPresenter"/> class.
  ''' </summary>
  ''' <param name="e">A XElement representing a UserInterfaceElement.</param>
  ''' <remarks></remarks>
  Protected Sub New(parent As ProfileSectionPresenter, e As System.Xml.Linq.XElement)
    MyBase.New(parent, e)
  End Sub
#End Region ' Constructors

#Region " Properties "
  ''' <summary>
  ''' Gets or sets the "ClassificationRef" value of this UserInterfaceElement
  ''' </summary>
  ''' <value>The classification ref.</value>
  ''' <remarks></remarks>
  Public Property ClassificationRef As String
    Get
      ' Returns Nothing when the element has no ClassificationRef attribute.
      Return Me.Element.@ClassificationRef
    End Get
    Set(value As String)
      ' Assigning Nothing removes the attribute instead of writing an empty value.
      Me.Element.@ClassificationRef = value
    End Set
  End Property
#End Region ' Properties

End Class

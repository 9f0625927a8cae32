' Binds a profile section presenter to one XElement and keeps the XML tree in step with the
' presenter's children. Each constructor either adopts a given element or builds one through the
' subclass's CreateElement. The child-added, child-inserted and child-removed overrides move each
' child's element to the matching place under this element.
Option Explicit On
Option Strict On

Imports SolbeLia.Interfaces.Application

Public MustInherit Class XmlElementSectionPresenter
  Inherits ProfileSectionPresenter

#Region " Fields "

  Private _element As XElement

#End Region

#Region " Methods "

  ''' <summary>
  ''' Called from a base constructor before the subclass constructor body runs, so overrides must
  ''' not depend on subclass state.
  ''' </summary>
  Protected MustOverride Function CreateElement() As XElement

#End Region

#Region " Constructors "

  Friend Sub New(ByVal parent As ProfileSectionPresenter, ByVal element As XElement)
    MyBase.New(parent)

    _element = element

  End Sub

  Friend Sub New(ByVal parent As ProfileSectionPresenter, ByVal element As XElement, ByVal localizationPath As String)
    MyBase.New(parent, localizationPath)

    _element = element

  End Sub

  Friend Sub New(ByVal parent As ProfileSectionPresenter)
    MyBase.New(parent)

    _element = Me.CreateElement()

  End Sub

  Friend Sub New(ByVal parent As ProfileSectionPresenter, ByVal localizationPath As String)
    MyBase.New(parent, localizationPath)

    _element = Me.CreateElement()

  End Sub

#End Region ' Constructors

#Region " Properties "

  Public ReadOnly Property Element As XElement
    Get
      Return _element
    End Get
  End Property

  Public Overrides ReadOnly Property Id As String
    Get
      ' Reads the Id attribute, which gives Nothing when the attribute is absent.
      Return Me.Element.@Id
    End Get
  End Property

#End Region ' Properties

#Region " Overloaded Methods "

  Friend Sub ReplaceElementWith(ByVal other As XElement)
    ' Swaps the node in the tree first, then repoints the field so the presenter follows the new
    ' element.
    _element.ReplaceWith(other)
    _element = other
  End Sub

  Protected Overrides Sub ChildSectionAdded(ByVal newChild As ProfileSectionPresenter)
    MyBase.ChildSectionAdded(newChild)
    ' The cast requires every child to be an XmlElementSectionPresenter. Its element is appended
    ' last.
    Me.Element.Add(CType(newChild, XmlElementSectionPresenter).Element)
  End Sub

  Protected Overrides Sub ChildSectionInserted(newChild As ProfileSectionPresenter, insertedAfter As ProfileSectionPresenter)
    MyBase.ChildSectionInserted(newChild, insertedAfter)
    ' Places the child's element directly after the sibling's element, so XML order matches
    ' presenter order.
    CType(insertedAfter, XmlElementSectionPresenter).Element.AddAfterSelf(CType(newChild, XmlElementSectionPresenter).Element)
  End Sub

  Protected Overrides Sub ChildSectionRemoved(oldChild As ProfileSectionPresenter)
    MyBase.ChildSectionRemoved(oldChild)
    ' Detaches the child's element from this one.
    CType(oldChild, XmlElementSectionPresenter).Element.Remove()
  End Sub

#End Region ' Overloaded Methods

End Class

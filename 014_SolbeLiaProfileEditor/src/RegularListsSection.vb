''' <summary>
''' Section Presenter for all regular lists of Static and Dynamic values
''' </summary>
''' <remarks></remarks>
Public Class RegularListsSection
  Inherits XmlElementSectionPresenter

#Region " Constructors "
  ''' <summary>
  ''' Initializes a new instance of the <see cref="RegularListsSection"/> class.
  ''' </summary>
  ''' <param name="parent">The parent.</param>
  ''' <remarks></remarks>
  Friend Sub New(parent As ListsSectionPresenter)

    ' Creates a new DataSet through CreateElement and then registers it with the profile's
    ' DataSets, so a list section created here is part of the profile from the start.
    MyBase.New(
      parent,
      "Modes.ProfileEditorMode.ProfileSections.RegularListsSection")

    Me.Root.Profile.DataSets.Add(Me.Element)

  End Sub

  ''' <summary>
  ''' Initializes a new instance of the <see cref="RegularListsSection"/> class.
  ''' </summary>
  ''' <param name="parent">The parent.</param>
  ''' <param name="e">The e.</param>
  ''' <remarks></remarks>
  Friend Sub New(ByVal parent As ListsSectionPresenter, e As XElement)
    ' Wraps a DataSet already in the profile; it is not registered again and only builds child
    ' sections from its XML.
    MyBase.New(
      parent,
      e,
      "Modes.ProfileEditorMode.ProfileSections.RegularListsSection")

    CreateLists()
  End Sub

#End Region ' Constructors

#Region " Methods "

  ''' <summary>
  ''' Creates the element.
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Protected Overrides Function CreateElement() As System.Xml.Linq.XElement

    ' Every new DataSet gets the Id "Static", which the Id property reads back.
    Return <data:DataSet Id="Static" xmlns:data="http://www.solbelia.com/Schemas/Data.1.1.0.xsd">

             </data:DataSet>
  End Function

  Friend Overrides Function CreateContextMenu() As ProfileSectionContextMenuItem

    Dim root = MyBase.CreateContextMenu()

    root.Children.Add(New AddChildSectionMenuItem(Of RegularListSectionPresenter)(root, "Modes.ProfileEditorMode.ProfileSections.RegularListsSection.AddListMenuItem"))

    Return root

  End Function

#End Region

#Region " Helper Methods "
  Private Sub CreateLists()

    ' Only DataTable children in the Data 1.1.0 namespace become child sections; any other child
    ' elements stay in the XML but are not shown.
    For Each item In Me.Element.Elements(XName.Get("DataTable", "http://www.solbelia.com/Schemas/Data.1.1.0.xsd"))
      Me.Children.Add(New RegularListSectionPresenter(Me, item))
    Next
  End Sub

#End Region

End Class

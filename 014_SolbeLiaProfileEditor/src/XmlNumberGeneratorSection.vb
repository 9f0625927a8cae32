Imports SolbeLia.Interfaces.Application
''' <summary>
''' XmlNumberGeneratorSection represents a XmlNumberGenerator in the UI.
''' </summary>
''' <remarks></remarks>
Public Class XmlNumberGeneratorSection
  Inherits NumberGeneratorSectionPresenterBase

#Region " Constructors "
  ''' <summary>
  ''' Initializes a new instance of the <see cref="XmlNumberGeneratorSection"/> class.
  ''' </summary>
  ''' <param name="parent">The parent.</param>
  ''' <remarks></remarks>
  Public Sub New(parent As ProfileSectionPresenter)
    ' Creates a new XmlNumberGenerator element and registers it with the profile.
    MyBase.New(parent)
  End Sub

  ''' <summary>
  ''' Initializes a new instance of the <see cref="XmlNumberGeneratorSection"/> class.
  ''' </summary>
  ''' <param name="parent">The parent.</param>
  ''' <param name="e">The e.</param>
  ''' <remarks></remarks>
  Public Sub New(parent As ProfileSectionPresenter, e As XElement)
    ' Wraps an existing element without registering it again.
    MyBase.New(parent, e)
  End Sub

#End Region ' Constructors

#Region " Methods "
  ''' <summary>
  ''' hideAdvancedSettings is not passed to the editor, which only gets this section and the close
  ''' callback.
  ''' </summary>
  Friend Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As SolbeLia.Interfaces.Application.EditorPresenter
    Return New XmlNumberGeneratorEditorPresenter(Me, editorClosed)
  End Function

#End Region

End Class

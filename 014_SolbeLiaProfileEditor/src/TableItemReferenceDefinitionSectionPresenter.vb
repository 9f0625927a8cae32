' Presents a table item reference definition. Editing is handled by
' TableItemReferenceEditorPresenter, and the header is built from the classification and from the
' activity used to create the reference.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik
Imports System.Text

Public Class TableItemReferenceDefinitionSectionPresenter
  Inherits ProfileSectionPresenter(Of TableItemReferenceDefinitionSection)

  Public Sub New(serviceContainer As IServiceContainer, section As TableItemReferenceDefinitionSection)
    MyBase.New(serviceContainer, section)
  End Sub

#Region "Methods"

  Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
    Return New TableItemReferenceEditorPresenter(Me, editorClosed)
  End Function

  Friend Overrides Sub UpdateHeader()
    ' Without an activity the header reads "Create table item reference for classification X".
    ' With classification Bolt and activity MakeRef it reads "For Bolt create reference using
    ' MakeRef". A missing classification shows as "?".
    If Section.CreateItemReferenceActivity Is Nothing Then
      Header = $"Create table item reference for classification {If(Section.Classification Is Nothing, "?", Section.Classification.DisplayName)}"
    Else
      Dim stringBuilder As New StringBuilder()
      stringBuilder.Append("If classification is ")

      Header = $"For {If(Section.Classification Is Nothing, "?", Section.Classification.DisplayName)} create reference using {If(Section.CreateItemReferenceActivity Is Nothing, "?", Section.CreateItemReferenceActivity.DisplayName)}"
    End If
  End Sub

#End Region

End Class

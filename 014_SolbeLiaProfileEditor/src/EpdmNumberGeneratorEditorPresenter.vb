Imports System.ComponentModel
Imports SolbeLia.ObveVik

''' <summary>
''' Editor for PDM number-generator sections: the section's settings and a test of the next serial
''' number.
''' </summary>
Public Class EpdmNumberGeneratorEditorPresenter
  Inherits GenericEditorPresenter(Of EpdmNumberGeneratorSectionPresenter)

  Private _testNumberGeneratorCommand As TestEpdmNumberGeneratorCommand
  Private _counterTestValue As String

  Friend Sub New(section As EpdmNumberGeneratorSectionPresenter, editorClosed As EditorClosedDelegate)
    MyBase.New(section, editorClosed)
    Me._testNumberGeneratorCommand = New TestEpdmNumberGeneratorCommand(Me)
  End Sub

  Public ReadOnly Property TestNumberGeneratorCommand As TestEpdmNumberGeneratorCommand
    Get
      Return Me._testNumberGeneratorCommand
    End Get
  End Property

  Public Property CounterTestValue As String
    Get
      Return Me._counterTestValue
    End Get
    Set(value As String)
      If Me._counterTestValue <> value Then
        Me._counterTestValue = value
        Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.CounterTestValue)))
      End If
    End Set
  End Property

End Class

' Tries the number generator set up in the parent editor's section. Each run builds a fresh
' generator, asks it for the next number and stores that in the editor's CounterTestValue so the
' view shows it. Any exception, whether from building or from generating, is shown in a message
' box and leaves the previous test value unchanged.
Imports System.ComponentModel
Imports SolbeLia.Library
Imports SolbeLia.NumberGenerator


Public Class TestEpdmNumberGeneratorCommand

  Inherits CommandPresenterBase

#Region " Private data "

  Private _numberGeneratorEditor As EpdmNumberGeneratorEditorPresenter

#End Region

#Region " Constructors "

  Friend Sub New(parent As EpdmNumberGeneratorEditorPresenter)

    MyBase.New(parent.ServiceContainer, "Modes.ProfileEditorMode.ProfileSections.ByType.NumberGeneratorSection.TestNumberGeneratorCommand")

    Me._numberGeneratorEditor = parent
    CanExecute = True
  End Sub

#End Region

#Region " Public methods "

#Region " Public properties "

  Public ReadOnly Property NumberGeneratorEditor As EpdmNumberGeneratorEditorPresenter
    Get
      Return Me._numberGeneratorEditor
    End Get
  End Property

  Protected Overrides Sub DoExecute(parameter As Object)

    MyBase.DoExecute(parameter)

    Try

      Dim generator As NumberGeneratorBase = Me.NumberGeneratorEditor.SectionPresenter.Section.CreateGenerator()
      Me.NumberGeneratorEditor.CounterTestValue = generator.GetNextNumber()

    Catch ex As Exception

      System.Windows.MessageBox.Show($"Failed to get next number: {ex.Message}")
    End Try
  End Sub
#End Region


#End Region

End Class

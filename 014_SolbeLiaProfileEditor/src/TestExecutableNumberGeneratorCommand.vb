' Tries the number generator of the parent executable generator editor. It builds a fresh
' generator from the section, takes the next number and stores it in the editor's
' CounterTestValue. It uses the same resource key as the EPDM test command.
Imports System.ComponentModel
Imports SolbeLia.Library
Imports SolbeLia.NumberGenerator


Public Class TestExecutableNumberGeneratorCommand

  Inherits CommandPresenterBase

#Region " Private data "

  Private _numberGeneratorEditor As ExecutableNumberGeneratorEditorPresenter

#End Region

#Region " Constructors "

  Friend Sub New(parent As ExecutableNumberGeneratorEditorPresenter)

    MyBase.New(parent.ServiceContainer, "Modes.ProfileEditorMode.ProfileSections.ByType.NumberGeneratorSection.TestNumberGeneratorCommand")

    Me._numberGeneratorEditor = parent
    CanExecute = True
  End Sub

#End Region

#Region " Public methods "

#Region " Public properties "

  Public ReadOnly Property NumberGeneratorEditor As ExecutableNumberGeneratorEditorPresenter
    Get
      Return Me._numberGeneratorEditor
    End Get
  End Property

  Protected Overrides Sub DoExecute(parameter As Object)

    MyBase.DoExecute(parameter)

    ' Only NumberGeneratorException is reported in a message box; any other exception from
    ' building the generator or getting the number propagates out of DoExecute.
    Try

      Dim generator As NumberGeneratorBase = Me.NumberGeneratorEditor.SectionPresenter.Section.CreateGenerator()
      Me.NumberGeneratorEditor.CounterTestValue = generator.GetNextNumber()

    Catch ex As NumberGeneratorException

      System.Windows.MessageBox.Show($"Failed to get next number: {ex.Message}")
    End Try
  End Sub
#End Region


#End Region

End Class

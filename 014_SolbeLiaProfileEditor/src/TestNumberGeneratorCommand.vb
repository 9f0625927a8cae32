' Tests the number generator configured in an XmlNumberGeneratorEditorPresenter. A background task
' first saves the editor's counter document to the editor's FullPath. A continuation on the
' dispatcher then creates a generator from the section and puts its next number in
' CounterTestValue. A last continuation reloads the counter document. Because the saved document
' holds only the last committed or loaded values, the test uses those values, and the final reload
' overwrites any pending edits in the editor's counter fields.
Imports SolbeLia.NumberGenerator

Public Class TestNumberGeneratorCommand
    Inherits Library.CommandPresenterBase

    Private _numberGeneratorEditor As XmlNumberGeneratorEditorPresenter

    Friend Sub New(parent As XmlNumberGeneratorEditorPresenter)
        MyBase.New(parent.ServiceContainer, "Modes.ProfileEditorMode.ProfileSections.ByType.NumberGeneratorSection.TestNumberGeneratorCommand")
        _numberGeneratorEditor = parent
        ' The command can be executed from the moment it is created.
        Me.CanExecute = True
    End Sub

    Public ReadOnly Property NumberGeneratorEditor() As XmlNumberGeneratorEditorPresenter
        Get
            Return _numberGeneratorEditor
        End Get
    End Property

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        Try
            Dim file = New IO.FileInfo(NumberGeneratorEditor.FullPath)
            ' The task is created unstarted so both continuations are attached before it runs at
            ' Start below.
            Dim myTask = New Task(Sub()
                                      ' If no counter document is loaded, this call throws. The
                                      ' task then faults, and the continuation reports the
                                      ' failure.
                                      NumberGeneratorEditor.CounterDocument.Save(NumberGeneratorEditor.FullPath)
                                  End Sub)

            ' This continuation runs whether the save succeeded or faulted, so the fault is
            ' checked explicitly inside it.
            myTask.ContinueWith(Sub(t)
                                    ' The message boxes and the CounterTestValue update are
                                    ' marshalled to the dispatcher thread.
                                    Dispatcher.Invoke(Sub()
                                                          Try
                                                              If t.IsFaulted Then
                                                                  ' After a failed save the generator is not created,
                                                                  ' and only the innermost exception's message is
                                                                  ' shown.
                                                                  System.Windows.MessageBox.Show($"Failed to save counter document: {t.Exception.GetBaseException().Message}")
                                                                  Return
                                                              End If
                                                              Dim generator = NumberGeneratorEditor.SectionPresenter.Section.CreateGenerator()
                                                              NumberGeneratorEditor.CounterTestValue = generator.GetNextNumber()
                                                          Catch ex As NumberGeneratorException
                                                              System.Windows.MessageBox.Show($"Failed to get next number: {ex.Message}")
                                                          End Try
                                                      End Sub)
                                End Sub).ContinueWith(Sub() Dispatcher.Invoke(Sub() NumberGeneratorEditor.LoadCounterDocument()))
            myTask.Start()
        Catch ex As NumberGeneratorException
            System.Windows.MessageBox.Show($"Failed to get next number: {ex.Message}")
        End Try
    End Sub

End Class

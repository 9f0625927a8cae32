' Document manager mode that takes its section from the first activation parameter and creates a
' SaveAsModePresenter once the base activation finishes. On RunTasks it queues an active-document
' update, then opens the save-as dialog with a new number.
Option Strict On
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.ObveVik
    <Mode(GetType(SaveAsModeSection))>
    Public Class SaveAsMode
        Inherits DocumentManagerMode

        Private _modeSection As SaveAsModeSection

        Sub New(application As IApplication)
            MyBase.New(application)
        End Sub

        Public Overrides ReadOnly Property ModeSection As ModeSection
            Get
                Return _modeSection
            End Get
        End Property

        Public Overrides Sub Activate(parameters() As Object)
            Dim params As New Queue(Of Object)(parameters)
            ' An empty array makes Dequeue throw, and a first item that is not a section makes
            ' CType throw; the remaining items go to the base in order.
            _modeSection = CType(params.Dequeue(), SaveAsModeSection)
            MyBase.Activate(params.ToArray())
        End Sub
        Public Overrides Sub Activate()
            MyBase.Activate()
            Presenter = New SaveAsModePresenter(Me)
        End Sub

        Public Overrides Sub RunTasks()
            MyBase.RunTasks()
            Application.EnqueueTask(Sub(token) UpdateActiveDocument(token), "Update active doc", Nothing, Nothing, False, False)
            Application.EnqueueTask(Sub()
                                    End Sub, "Activate home mode", Nothing, Nothing, False, False)
            Application.ShowSaveDocumentAsDialogWithNewNumber(False)
        End Sub

        Public Overrides Property IgnorePartNumbers As Boolean
            Get
                ' Always reports True; the setter still stores the value in the base.
                Return True
            End Get
            Set(value As Boolean)
                MyBase.IgnorePartNumbers = value
            End Set
        End Property
    End Class
End Namespace

Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A choice of where the properties mode reads and writes the variables of the selection.
    ''' </summary>
    Public MustInherit Class InputModeItem
        Inherits SolbeLia.Library.PresenterBase

        Private ReadOnly _presenter As PropertiesModePresenter
        Private ReadOnly _source As VariableValueSource

        Protected Sub New(presenter As PropertiesModePresenter, source As VariableValueSource)
            MyBase.New(presenter.ServiceContainer)
            _presenter = presenter
            _source = source
        End Sub

        Public ReadOnly Property VariableValueSource As VariableValueSource
            Get
                Return _source
            End Get
        End Property

        Public Sub Execute()
            _presenter.VariableValueSource = _source
        End Sub

    End Class

End Namespace

Imports System.ComponentModel
Imports SolbeLia.Interfaces.ObveVik
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik

    Partial Public Class PropertiesModePresenter

        Private _variableValueSource As VariableValueSource = VariableValueSource.Hybrid

        Friend Sub New(mode As PropertiesMode)
            MyBase.New(mode)
        End Sub

        Protected Overrides Function CreateTableViewPresenter() As TableViewPresenter
            Return New PropertiesTableViewPresenter(Me)
        End Function

        Public ReadOnly Property Title As String Implements IPropertiesModePresenter.Title
            Get
                Dim section = Mode.ModeSection
                Return If(section Is Nothing, String.Empty, section.Name)
            End Get
        End Property

        ''' <summary>
        ''' Where the mode reads and writes the variables of the selection: the model, the
        ''' configuration, or each variable's own choice (Hybrid).
        ''' </summary>
        Public Property VariableValueSource As VariableValueSource
            Get
                Return _variableValueSource
            End Get
            Set(value As VariableValueSource)
                If _variableValueSource = value Then Return
                _variableValueSource = value
                OnPropertyChanged(New PropertyChangedEventArgs("VariableValueSource"))
            End Set
        End Property

    End Class

End Namespace

' Defines a parameter control that offers data-view rows to pick from, plus editable text and a
' display member path.
Imports SolbeLia.Interfaces.Cad

Public Interface IComboBoxPresenter
    Inherits IParameterControlPresenter

    ReadOnly Property Header As String

    ReadOnly Property Items As DataView

    Property SelectedItem As DataRowView

    Property Text As String

    Property DisplayMemberPath As String

End Interface

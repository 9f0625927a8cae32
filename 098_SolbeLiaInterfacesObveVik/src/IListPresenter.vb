' A profile list control bound to a parameter id. Its items come from a DataView with a selected
' row.
Imports System.ComponentModel

Public Interface IListPresenter
    Inherits IProfileElementPresenter
    Inherits IParameterControlPresenter
    ReadOnly Property Header() As String
    ReadOnly Property Items() As DataView
    Property SelectedItem() As DataRowView
    ''' <summary>
    ''' Text sits beside SelectedItem, and DisplayMemberPath names the column shown for each row.
    ''' </summary>
    Property Text() As String
    Property DisplayMemberPath() As String
End Interface

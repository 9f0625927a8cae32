''' <summary>
''' Menu item labelled with an ExpressionPart's name. When its command executes, it hands that part
''' to the addPart callback given at construction.
''' </summary>
Public Class ExpressionPartMenuItemPresenter
    Inherits MenuItemPresenter

    Private ReadOnly _vp As ExpressionPart
    Private ReadOnly _addPart As Action(Of ExpressionPart)

    Public Sub New(ByVal vp As ExpressionPart, ByVal addPart As Action(Of ExpressionPart))
        MyBase.New(vp.Name)
        If addPart Is Nothing Then Throw New ArgumentNullException(NameOf(addPart))
        If vp Is Nothing Then Throw New ArgumentNullException(NameOf(vp))
        _vp = vp
        _addPart = addPart
        ' The command holds this presenter, so Execute runs Add, which invokes _addPart with _vp.
        Command = New AddExpressionPartCommand(Me)
    End Sub

    Public Sub Add()
        _addPart.Invoke(_vp)
    End Sub

End Class

' Base for menu commands that act on a ServicePresenter: the constructor stores the presenter and
' sets caption and tooltip, and subclasses reach the presenter through the ServicePresenter
' property in their DoExecute.
Imports SolbeLia.Library

Public Class ServicePresenterCommand
    Inherits Library.CommandPresenterBase

#Region "Member Variables"

    Private _parent As ServicePresenter

#End Region

#Region "Construction"

    Public Sub New(parent As ServicePresenter, header As String, tooltip As String)
        _parent = parent

        Me.Header = header
        Me.ToolTip = tooltip
    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property ServicePresenter As ServicePresenter
        Get
            Return _parent
        End Get
    End Property

#End Region

End Class

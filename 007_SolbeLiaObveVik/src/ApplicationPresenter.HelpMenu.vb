Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.ObveVik

    Partial Public Class ApplicationPresenter

        Private _helpMenu As IMenuItemPresenter

        ''' <summary>
        ''' The help menu (help and About) the host adds to the CAD system's own Help menu.
        ''' </summary>
        Public ReadOnly Property HelpMenu As IMenuItemPresenter
            Get
                If _helpMenu Is Nothing Then _helpMenu = New ObveVik.HelpMenu(Me)
                Return _helpMenu
            End Get
        End Property

    End Class

End Namespace

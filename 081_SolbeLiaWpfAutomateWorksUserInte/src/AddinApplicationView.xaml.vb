' View registered under the "AddIn" key for the application presenter interface, kept apart from
' the other views of that interface by that key. Its shared constructor registers licenses once
' before the first instance, and F1 pressed inside the control requests help.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports SolbeLia.Interfaces.Application


<Represents(GetType(SolbeLia.Interfaces.AutomateWorks.IAutomateWorksApplicationPresenter), "AddIn")>
Partial Public Class AddinApplicationView : Inherits UserControl : Implements IView

#Region "Shared Constructor"

    Shared Sub New()
        Licenses.RegisterLicenses()
    End Sub

#End Region

#Region "Public Constructor"

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

#Region "Private Members"

    Private Sub AddinApplicationView_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.F1 Then
            ' The key counts as handled only when ShowHelp returns True, so otherwise it keeps
            ' routing to outer handlers.
            e.Handled = HelpServiceHelper.ShowHelp()
        Else
            e.Handled = False
        End If
    End Sub

#End Region

#Region "Public Members"

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return TryCast(DataContext, IPresenter)
        End Get

        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

#End Region

End Class

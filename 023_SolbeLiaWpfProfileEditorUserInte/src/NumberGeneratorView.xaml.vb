' WPF control paired with XmlNumberGeneratorEditorPresenter through the Represents attribute; its
' presenter is kept in DataContext, so XAML bindings resolve against that presenter.
Imports System.Diagnostics.CodeAnalysis
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(XmlNumberGeneratorEditorPresenter))>
Public Class NumberGeneratorView : Inherits UserControl : Implements IView

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' DirectCast throws if DataContext holds something other than an IPresenter, while
            ' Nothing passes through.
            Return DirectCast(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class

' WPF view for ActivityEditor whose presenter lives only in DataContext, the one store both
' accessors share.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor
Imports System.Windows.Controls

<Represents(GetType(ActivityEditor))>
Partial Public Class ActivityEditorView
    Inherits UserControl
    Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' A null DataContext yields Nothing; any other value that is not an IPresenter makes
            ' CType throw.
            Return CType(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class

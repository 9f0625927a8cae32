' View linked through the Represents attribute to ParentValuePresenter; it stores its presenter
' only as DataContext, so the XAML binds straight to it.
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor


<Represents(GetType(ParentValuePresenter))>
Public Class FileNameDefinitionParentValueView
    Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class

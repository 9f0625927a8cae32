' Stores the Presenter in the WPF DataContext; reading it back converts the DataContext to
' IPresenter and fails on any other type.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(FormatVariableTypeEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class FormatVariableTypeView2
    Implements IView

#Region "Properties"

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

#End Region 'Properties

End Class

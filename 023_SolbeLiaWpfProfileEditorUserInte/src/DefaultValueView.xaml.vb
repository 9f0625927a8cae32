Imports SolbeLia.Interfaces.Application

''' <summary>
''' Unlike its siblings, this view carries no Represents attribute naming a presenter type.
''' </summary>
Public Class DefaultValueView
    Implements IView
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class

Imports SolbeLia.ObveVik

<Interfaces.Application.Represents(GetType(DimensionTextValuePresenter))>
Partial Public Class DimensionTextValueView
    Implements Interfaces.Application.IView

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' The presenter is stored as DataContext, so bindings resolve against it. A DataContext of
    ''' another type makes the getter throw.
    ''' </summary>
    Public Property Presenter As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As Interfaces.Application.IPresenter)
            DataContext = value
        End Set
    End Property
End Class

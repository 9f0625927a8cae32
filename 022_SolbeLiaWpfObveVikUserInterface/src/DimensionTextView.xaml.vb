Imports SolbeLia.ObveVik

<Interfaces.Application.Represents(GetType(DimensionTextPresenter))>
Partial Public Class DimensionTextView
    Implements Interfaces.Application.IView

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' The presenter lives in DataContext for bindings. A DataContext that is not an IPresenter
    ''' makes the getter throw.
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

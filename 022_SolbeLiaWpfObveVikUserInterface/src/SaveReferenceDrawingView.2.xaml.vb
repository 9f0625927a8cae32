' Code-behind for the save reference drawing view, linked to its presenter by the Represents
' attribute. The presenter lives in DataContext.
Imports SolbeLia.ObveVik

<Interfaces.Application.Represents(GetType(SaveReferenceDrawingPresenter))>
Partial Public Class SaveReferenceDrawingView
    Inherits UserControl
    Implements Interfaces.Application.IView
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub

    Public Property Presenter As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
        Get
            ' TryCast gives Nothing when DataContext is not an IPresenter, rather than throwing.
            Return TryCast(DataContext, Interfaces.Application.IPresenter)
        End Get
        Set(ByVal value As Interfaces.Application.IPresenter)
            DataContext = value
        End Set
    End Property
End Class

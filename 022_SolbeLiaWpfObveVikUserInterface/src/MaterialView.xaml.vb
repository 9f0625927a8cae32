' Code-behind for the view that the Represents attribute ties to MaterialsPresenter. It forwards
' each text change in MaterialCombo1 to the presenter's Filter.
Imports QuaneniaSoftware.Ribbon
Imports SolbeLia.Interfaces.Application
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports SolbeLia.ObveVik

<Represents(GetType(MaterialsPresenter))>
Partial Public Class MaterialView
    Implements IView

    Private _typedPresenter As MaterialsPresenter

    Public Sub New()
        Me.InitializeComponent()

    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
            ' The setter caches the typed presenter here; any other presenter type leaves it
            ' Nothing.
            _typedPresenter = TryCast(DataContext, MaterialsPresenter)
        End Set
    End Property

    Private Sub MaterialCombo1_TextChanged_1(sender As Object, e As TextChangedEventArgs)
        ' Text changes that happen before a MaterialsPresenter is assigned are ignored.
        If _typedPresenter Is Nothing Then
            Return
        End If

        _typedPresenter.Filter = MaterialCombo1.Text

    End Sub

End Class

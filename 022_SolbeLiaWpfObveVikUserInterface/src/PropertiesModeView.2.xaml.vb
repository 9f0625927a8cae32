Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports System.Windows.Controls

''' <summary>
''' View for the properties mode dialog that allows the user to edit properties
''' </summary>
<Represents(GetType(PropertiesModePresenter))>
Partial Public Class PropertiesModeView : Inherits UserControl : Implements IView


    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' The getter converts the local or inherited DataContext back to a presenter. Any
            ' other DataContext value makes it throw.
            Return DataContext
        End Get
        Set(ByVal value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class

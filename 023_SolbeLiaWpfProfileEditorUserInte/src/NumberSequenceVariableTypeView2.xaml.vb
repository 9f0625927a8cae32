Imports SolbeLia.ProfileEditor

''' <summary>
''' Interaction logic for NumberSequenceVariableTypeView2.xaml
''' </summary>
<Interfaces.Application.Represents(GetType(NumberSequenceVariableTypeEditorPresenter))>
<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
Partial Public Class NumberSequenceVariableTypeView2
    Implements Interfaces.Application.IView

    Public Property Presenter As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
        Get
            ' If no presenter was set here, this returns the parent's inherited DataContext,
            ' and the conversion to IPresenter throws when that object is not one.
            Return DataContext
        End Get
        Set(value As Interfaces.Application.IPresenter)
            DataContext = value
        End Set
    End Property

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class

' WPF view marked as representing PdmLoginCommandEditor; its presenter is stored as DataContext,
' so setting Presenter raises DataContextChanged, which the constructor routes to the view's
' handler.
Imports SolbeLia.Interfaces.Application
Imports System.Security

<RepresentsAttribute(GetType(SolbeLia.AutomateWorks.PdmLoginCommandEditor))>
Partial Public Class PdmLoginCommandEditorView 
    Implements SolbeLia.Interfaces.Application.IView
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AddHandler Me.DataContextChanged, New System.Windows.DependencyPropertyChangedEventHandler(AddressOf PdmLoginCommandEditorView_DataContextChanged)
    End Sub

    Public Property Presenter() As IPresenter Implements IView.Presenter
        Get
            ' CType returns Nothing for a null DataContext but throws if it holds a non-IPresenter
            ' object.
            Return CType(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property
End Class

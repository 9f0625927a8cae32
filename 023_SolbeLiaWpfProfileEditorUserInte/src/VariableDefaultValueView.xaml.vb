Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(ClassificationDefaultValueSectionEditorPresenter))>
Public Class ClassificationVariableDefaultValueView
    Implements IView

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' DataContext is inherited in WPF, so until a presenter is set this returns the
            ' parent element's data context.
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property



End Class

<Represents(GetType(VariableDefaultValueSectionEditorPresenter))>
Public Class VariableDefaultValueView
    Implements IView

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' Reading back requires DataContext to be an IPresenter or Nothing; any other
            ' object fails the implicit conversion.
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property



End Class

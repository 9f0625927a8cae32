Imports System.ComponentModel
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Wpf
Imports Xunit

<Assembly: ViewAssembly>

Public Class ViewFactoryTests

    ''' <summary>
    ''' The view for a presenter is picked by presenter type, the factory's default filter and the
    ''' theme: the "AddIn" view wins over the unfiltered one, and of two themed views only the one
    ''' for the current theme is kept. The view is handed its presenter.
    ''' </summary>
    <Fact>
    Public Sub CreateViewPicksDefaultFilterAndCurrentTheme()
        Dim factory As New ViewFactory(GetType(ViewFactoryTests).Assembly, "AddIn")
        factory.Initialize("Dark")
        factory.AddViewsFromAssembly(GetType(ViewFactoryTests).Assembly)
        Dim application As New ApplicationPresenter()
        Dim document As New DocumentPresenter()

        Dim applicationView = factory.CreateView(application)
        Dim documentView = factory.CreateView(document)

        Assert.IsType(Of AddInApplicationView)(applicationView)
        Assert.Same(application, applicationView.Presenter)
        Assert.IsType(Of DarkDocumentView)(documentView)
    End Sub

    ''' <summary>
    ''' A presenter with no view of its own gets the view of its base type.
    ''' </summary>
    <Fact>
    Public Sub CreateViewFallsBackToTheBaseTypesView()
        Dim factory As New ViewFactory(GetType(ViewFactoryTests).Assembly, "AddIn")
        factory.Initialize("Light")
        factory.AddViewsFromAssembly(GetType(ViewFactoryTests).Assembly)

        Assert.IsType(Of LightDocumentView)(factory.CreateView(New DrawingPresenter()))
    End Sub

End Class

Public Class FakePresenter
    Implements IPresenter

    Public Property IsEnabled As Boolean Implements IPresenter.IsEnabled
    Public Property IsVisible As Boolean Implements IPresenter.IsVisible
    Public ReadOnly Property ServiceContainer As IServiceContainer Implements IPresenter.ServiceContainer
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Function CreateView() As IView Implements IPresenter.CreateView
        Return Nothing
    End Function

    Public Function CreateView(filter As String) As IView Implements IPresenter.CreateView
        Return Nothing
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Public Class ApplicationPresenter
    Inherits FakePresenter
End Class

Public Class DocumentPresenter
    Inherits FakePresenter
End Class

Public Class DrawingPresenter
    Inherits DocumentPresenter
End Class

Public Class FakeView
    Implements IView
    Public Property Presenter As IPresenter Implements IView.Presenter
End Class

<Represents(GetType(ApplicationPresenter))>
Public Class ApplicationView
    Inherits FakeView
End Class

<Represents(GetType(ApplicationPresenter), "AddIn")>
Public Class AddInApplicationView
    Inherits FakeView
End Class

<Represents(GetType(DocumentPresenter))>
<Theme("Light")>
Public Class LightDocumentView
    Inherits FakeView
End Class

<Represents(GetType(DocumentPresenter))>
<Theme("Dark")>
Public Class DarkDocumentView
    Inherits FakeView
End Class

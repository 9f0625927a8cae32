Imports SolbeLia.Interfaces.Application

Namespace Global.SolbeLia.Library.Application

    ''' <summary>
    ''' Creates presenters of the registered types: the first registered type that implements the
    ''' requested interface is built with the parent presenter, or with the application when there
    ''' is none. A view is given the presenter its RepresentsAttribute names.
    ''' </summary>
    Public Class PresenterFactory
        Implements IPresenterFactory

        Private ReadOnly _application As IApplication
        Private ReadOnly _types As New List(Of Type)

        Public Sub New(application As IApplication)
            _application = application
        End Sub

        Public ReadOnly Property Application As IApplication
            Get
                Return _application
            End Get
        End Property

        Public Overridable Sub Initialize() Implements IPresenterFactory.Initialize
            _types.Clear()
        End Sub

        Protected Sub RegisterType(presenterType As Type)
            If Not _types.Contains(presenterType) Then _types.Add(presenterType)
        End Sub

        Public Function CreatePresenter(presenterInterfaceType As Type) As IPresenter Implements IPresenterFactory.CreatePresenter
            Dim presenterType = FindType(presenterInterfaceType)
            If presenterType Is Nothing Then Return Nothing
            Return CType(Activator.CreateInstance(presenterType, _application), IPresenter)
        End Function

        Public Function CreatePresenter(parentPresenter As IPresenter, presenterInterfaceType As Type) As IPresenter Implements IPresenterFactory.CreatePresenter
            Dim presenterType = FindType(presenterInterfaceType)
            If presenterType Is Nothing Then Return Nothing
            Return CType(Activator.CreateInstance(presenterType, parentPresenter), IPresenter)
        End Function

        Public Function CreatePresenter(view As IView) As IPresenter Implements IPresenterFactory.CreatePresenter
            Return CreatePresenter(Nothing, view)
        End Function

        Public Function CreatePresenter(parentPresenter As IPresenter, view As IView) As IPresenter Implements IPresenterFactory.CreatePresenter
            Dim attribute = view.GetType().GetCustomAttributes(GetType(RepresentsAttribute), True).Cast(Of RepresentsAttribute)().FirstOrDefault()
            If attribute Is Nothing Then Return Nothing
            Dim presenter As IPresenter = If(parentPresenter Is Nothing, CreatePresenter(attribute.PresenterType), CreatePresenter(parentPresenter, attribute.PresenterType))
            If presenter IsNot Nothing Then view.Presenter = presenter
            Return presenter
        End Function

        Private Function FindType(presenterInterfaceType As Type) As Type
            Return _types.FirstOrDefault(Function(t) presenterInterfaceType.IsAssignableFrom(t))
        End Function

    End Class

End Namespace

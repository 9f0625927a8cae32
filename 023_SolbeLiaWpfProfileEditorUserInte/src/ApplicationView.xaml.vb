Imports System.Globalization
Imports System.Windows.Data
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

''' <summary>
''' The main window's view: the ribbon with the application's menus, command tabs and recent files,
''' and below it the view of the active mode.
''' </summary>
<Represents(GetType(ApplicationPresenter))>
Public Class ApplicationView
    Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class

''' <summary>
''' The view of a presenter, made by the view factory of the presenter's services.
''' </summary>
Public Class PresenterViewConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return TryCast(value, IPresenter)?.CreateView()
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function

End Class

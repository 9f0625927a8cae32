' Holds the view for IMessageService and a binding converter that turns a message presenter's
' Severity into a 16x16 icon element for display.
Imports SolbeLia.Interfaces.AutomateWorks
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Wpf.Icons
Imports System.Globalization
Imports System.Windows.Data

<Represents(GetType(IMessageService))>
<Theme("Light")>
<Theme("Dark")>
Public Class MessageServiceView2
    Implements IView

    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

    End Sub
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property
End Class

Public Class MessageIconConverter2
    Implements IValueConverter

    ''' <summary>
    ''' Each call builds a new icon instance; for example, Severity.Error yields an ErrorIcon16x16.
    ''' </summary>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim messagePresenter As IMessagePresenter = TryCast(value, IMessagePresenter)
        ' Returning Binding.DoNothing leaves the target's current value untouched when the bound
        ' item is not a message presenter.
        If messagePresenter Is Nothing Then Return Binding.DoNothing
        Select Case messagePresenter.Severity
            Case Severity.Information
                Return New MessageIcon16x16
            Case Severity.Warning
                Return New WarningIcon16x16
            Case Severity.Error
                Return New ErrorIcon16x16
            Case Severity.Serious
                Return New SeriousWarningIcon16x16
        End Select
        ' Any severity not matched above falls back to the warning icon.
        Return New WarningIcon16x16

    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' The binding is one-way, so nothing is written back to the source.
        Return Binding.DoNothing
    End Function


End Class

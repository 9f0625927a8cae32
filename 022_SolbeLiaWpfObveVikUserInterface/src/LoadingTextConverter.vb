' Builds the status message shown over an item grid from two bound values, the grid's update state
' and its presenter. The presenter supplies the translation service, and the state picks a
' translated loading message or no-items message.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports System.Windows.Data

Public Class LoadingTextConverter
    Implements IMultiValueConverter

    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IMultiValueConverter.Convert
        ' The values array must hold at least two entries; an unresolved state or a missing
        ' presenter gives empty text instead of an error.
        If values(0) Is System.Windows.DependencyProperty.UnsetValue OrElse Not TypeOf values(1) Is ItemGridPresenter Then
            Return String.Empty
        End If
        Dim currentStatus As UpdateState = CInt(values(0))
        Dim presenter As ItemGridPresenter = CType(values(1), ItemGridPresenter)

        ' The translator is fetched again on each conversion and is not cached.
        Dim translator = presenter.ServiceContainer.GetService(Of ITranslationProvider)()

        Dim result As String = String.Empty

        ' Any state not listed below leaves the text empty, so no message is shown.
        Select Case currentStatus
            Case UpdateState.LoadingItems,
                 UpdateState.RefreshingColumnItems,
                 UpdateState.RebuildingRows
                result = translator.Translate("Modes.DocumentManagerMode.Messages.TableView.LoadingMessage.Message") '"Loading items..."
            Case UpdateState.NoItemsToDisplay
                result = translator.Translate("Modes.DocumentManagerMode.Messages.TableView.NoItemsToDisplayMessage.Message") '"No items to display."
        End Select

        Return result

    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As Globalization.CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        ' One DoNothing per source binding leaves both sources unchanged.
        Return {Binding.DoNothing, Binding.DoNothing}
    End Function
End Class

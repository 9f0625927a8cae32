' Chooses how print-mode output presenters are shown. SelectTemplate looks up one of three named
' DataTemplate resources from the container, based on the item's type. GetTemplateFor separately
' builds a code template of a part icon and the bound FileName, but only for file outputs, and
' SelectTemplate does not call it.
Imports SolbeLia.ObveVik
Imports SolbeLia.Wpf.Icons
Imports System.Windows
Imports System.Windows.Controls

Public Class PrintModeOutputTypePresenterTemplateSelector
    Inherits DataTemplateSelector


    Private Shared Function GetIcon() As FrameworkElementFactory

        Dim iconFactory As New FrameworkElementFactory(GetType(PartIcon))

        Return iconFactory

    End Function


    ''' <summary>
    ''' Returns Nothing unless the presenter is a PrintModeOutputFilePresenter, so a Nothing
    ''' argument or any other output type gets no template.
    ''' </summary>
    Public Shared Function GetTemplateFor(ByVal file As PrintModeOutputTypePresenter) As DataTemplate

        Dim msg = TryCast(file, PrintModeOutputFilePresenter)

        If msg Is Nothing Then
            Return Nothing
        End If

        Dim dataTemplate As New DataTemplate
        Dim stackPanelFactory As New FrameworkElementFactory(GetType(StackPanel))

        stackPanelFactory.SetValue(StackPanel.OrientationProperty, Orientation.Horizontal)

        Dim textFactory As FrameworkElementFactory = Nothing

        stackPanelFactory.AppendChild(GetIcon())

        textFactory = New FrameworkElementFactory(GetType(TextBlock))
        textFactory.SetBinding(TextBlock.TextProperty, New System.Windows.Data.Binding("FileName") With {.Mode = System.Windows.Data.BindingMode.OneWay})

        stackPanelFactory.AppendChild(textFactory)

        dataTemplate.VisualTree = stackPanelFactory

        Return dataTemplate

    End Function


    Public Overrides Function SelectTemplate(ByVal item As Object, ByVal container As DependencyObject) As DataTemplate

        If item Is Nothing Then
            Return Nothing
        End If

        ' FindResource searches from the container up its element tree and then the application
        ' resources, and throws if the key is not found.
        Dim window As FrameworkElement = TryCast(container, FrameworkElement)

        ' An item of none of the three presenter types falls through to return Nothing.
        If TypeOf item Is PrintModeOutputFilePresenter Then
            Return TryCast(window.FindResource("PrintModeFileOutputPresenterTemplate"), DataTemplate)
        ElseIf TypeOf item Is PrintModeNotOutputPresenter Then
            Return TryCast(window.FindResource("PrintModeNotOutputPresenterTemplate"), DataTemplate)
        ElseIf TypeOf item Is PrintModePrinterOutputPresenter Then
            Return TryCast(window.FindResource("PrintModePrinterOutputPresenterTemplate"), DataTemplate)
        End If

        Return Nothing

    End Function


End Class

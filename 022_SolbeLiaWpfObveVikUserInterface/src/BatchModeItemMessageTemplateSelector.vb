' Builds WPF data templates in code for batch-mode log messages, each a horizontal StackPanel of
' severity icons and text. SelectTemplate casts the item and hands it to GetTemplateFor, which
' creates a new template on every call, and GetIcon supplies the sized icon factory for a level. A
' grouped message gets an icon and a bound count for each level whose count is above zero, in the
' order info, warning, error, critical. Any other message gets one icon for its own level, its
' text, and its detailed text as a tooltip.
Imports SolbeLia.ObveVik
Imports SolbeLia.Wpf.Icons
Imports System.Windows
Imports System.Windows.Controls

Public Class BatchModeItemMessageTemplateSelector
    Inherits DataTemplateSelector

    ''' <summary>
    ''' Maps a level to a 16-pixel-high icon factory with a 1-pixel top margin, or returns Nothing
    ''' for any level outside the five cases below.
    ''' </summary>
    Private Shared Function GetIcon(ByVal level As LogLevel) As FrameworkElementFactory

        Dim iconFactory As FrameworkElementFactory = Nothing

        Select Case level
            Case LogLevel.Error
                iconFactory = New FrameworkElementFactory(GetType(ErrorIcon16x16))
            Case LogLevel.Warning
                iconFactory = New FrameworkElementFactory(GetType(WarningIcon16x16))
            Case LogLevel.Critical
                iconFactory = New FrameworkElementFactory(GetType(SeriousWarningIcon16x16))
            Case LogLevel.Info
                iconFactory = New FrameworkElementFactory(GetType(InfoIcon16x16))
            Case LogLevel.Success
                iconFactory = New FrameworkElementFactory(GetType(ApplyIcon16x16))
        End Select

        ' Returning here keeps the SetValue calls below from running on a missing factory.
        If iconFactory Is Nothing Then
            Return Nothing
        End If

        iconFactory.SetValue(FrameworkElement.HeightProperty, 16.0)
        iconFactory.SetValue(FrameworkElement.MarginProperty, New Thickness(0, 1, 0, 0))

        Return iconFactory

    End Function


    ''' <summary>
    ''' Returns Nothing for a Nothing message; otherwise the result is a template with no data type,
    ''' built only for this message.
    ''' </summary>
    Public Shared Function GetTemplateFor(ByVal message As BatchModeItemMessagePresenter) As DataTemplate

        If message Is Nothing Then
            Return Nothing
        End If

        Dim dataTemplate As New DataTemplate
        Dim stackPanelFactory As New FrameworkElementFactory(GetType(StackPanel))

        stackPanelFactory.SetValue(StackPanel.OrientationProperty, Orientation.Horizontal)

        If TypeOf message Is MultipleItemMessagesMessage Then

            Dim combinedMessage As MultipleItemMessagesMessage = CType(message, MultipleItemMessagesMessage)

            Dim textFactory As FrameworkElementFactory = Nothing

            ' Counts are read once, while the template is built, so a count that later rises from
            ' zero gets no block until a new template is made; for example, InfoCount 0 and
            ' ErrorCount 3 give just the error icon followed by the bound text "3".
            If combinedMessage.InfoCount > 0 Then

                ' GetIcon never returns Nothing for Info, Warning, Error or Critical, so each
                ' grouped block always has its icon.
                stackPanelFactory.AppendChild(GetIcon(LogLevel.Info))

                textFactory = New FrameworkElementFactory(GetType(TextBlock))
                ' The path is resolved by name against the row's DataContext at run time, so
                ' renaming the InfoCount property breaks the display without a compile error.
                textFactory.SetBinding(TextBlock.TextProperty, New System.Windows.Data.Binding("InfoCount"))
                ' The top margin of 2.5 moves the count down below the icon's top edge, and the
                ' other three counts use the same offset.
                textFactory.SetValue(FrameworkElement.MarginProperty, New Thickness(0, 2.5, 0, 0))

                stackPanelFactory.AppendChild(textFactory)

            End If

            If combinedMessage.WarningCount > 0 Then

                stackPanelFactory.AppendChild(GetIcon(LogLevel.Warning))

                textFactory = New FrameworkElementFactory(GetType(TextBlock))
                textFactory.SetBinding(TextBlock.TextProperty, New System.Windows.Data.Binding("WarningCount"))
                textFactory.SetValue(FrameworkElement.MarginProperty, New Thickness(0, 2.5, 0, 0))

                stackPanelFactory.AppendChild(textFactory)

            End If

            If combinedMessage.ErrorCount > 0 Then

                stackPanelFactory.AppendChild(GetIcon(LogLevel.Error))

                textFactory = New FrameworkElementFactory(GetType(TextBlock))
                textFactory.SetBinding(TextBlock.TextProperty, New System.Windows.Data.Binding("ErrorCount"))
                textFactory.SetValue(FrameworkElement.MarginProperty, New Thickness(0, 2.5, 0, 0))

                stackPanelFactory.AppendChild(textFactory)

            End If

            If combinedMessage.CriticalCount > 0 Then

                stackPanelFactory.AppendChild(GetIcon(LogLevel.Critical))

                textFactory = New FrameworkElementFactory(GetType(TextBlock))
                textFactory.SetBinding(TextBlock.TextProperty, New System.Windows.Data.Binding("CriticalCount"))

                textFactory.SetValue(FrameworkElement.MarginProperty, New Thickness(0, 2.5, 0, 0))

                stackPanelFactory.AppendChild(textFactory)

            End If

        Else

            ' A message that is not grouped shows its own level, text and details.
            Dim icon As FrameworkElementFactory = GetIcon(message.Level)

            ' A level without an icon mapping still shows its text, just with no icon in front.
            If icon IsNot Nothing Then
                stackPanelFactory.AppendChild(icon)
            End If

            Dim textFactory As New FrameworkElementFactory(GetType(TextBlock))

            ' SetValue copies the current text and details into the template, so later changes to
            ' the message are not shown unless a new template is built.
            textFactory.SetValue(TextBlock.TextProperty, message.Message)
            textFactory.SetValue(FrameworkElement.ToolTipProperty, message.DetailedMessage)
            textFactory.SetValue(FrameworkElement.VerticalAlignmentProperty, VerticalAlignment.Center)

            stackPanelFactory.AppendChild(textFactory)

        End If

        dataTemplate.VisualTree = stackPanelFactory

        Return dataTemplate

    End Function

    ''' <summary>
    ''' Items that are not BatchModeItemMessagePresenter become Nothing through TryCast, and
    ''' GetTemplateFor then returns Nothing for them.
    ''' </summary>
    Public Overrides Function SelectTemplate(ByVal item As Object, ByVal container As DependencyObject) As DataTemplate
        Return GetTemplateFor(TryCast(item, BatchModeItemMessagePresenter))
    End Function

End Class

' Lets the user edit a profile property value in a RichTextBox, where plain text is mixed with
' inline tokens for settings and environment variables. When the DataContext changes, the
' presenter is stored and the editor is set to single or multiline. A handler for building the
' right-click menu on demand is attached once, and the document is then filled by the presenter
' through the CreateInline callbacks. Edits go back the other way through WriteToProperty, either
' on lost focus or right after a token is inserted from the menu. The shared _changingText flag
' stops a read and a write from running inside each other.
Imports SolbeLia.Wpf.ProfileEditor.Icons
Imports SolbeLia.ObveVik
Imports SolbeLia.ProfileEditor
Imports SolbeLia.ObveVik.Profile
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media

''' <summary>
''' Interaction logic for ProfileSectionPropertyEditorView.xaml
''' </summary>
<SolbeLia.Interfaces.Application.Theme("Light")>
<SolbeLia.Interfaces.Application.Theme("Dark")>
Partial Public Class ProfileSectionPropertyStringEditorView2

    ''' <summary>
    ''' WithEvents makes the Handles clause on _prop_PropertyChanged move to each newly assigned
    ''' presenter and drop the old one.
    ''' </summary>
    Private WithEvents _prop As ProfileSectionPropertyEditorPresenter
    ''' <summary>
    ''' Setting Expression inside WriteToProperty can raise PropertyChanged, which calls
    ''' ReadFromProperty. This flag makes that nested call return early, so the document the user
    ''' typed is not rebuilt underneath them.
    ''' </summary>
    Private _changingText As Boolean       ' When true, we are currently loading or saving from or to the property
    ''' <summary>
    ''' DataContext can change many times, but the PreviewMouseDown lambda must be attached only
    ''' once, or each right-click would run it again.
    ''' </summary>
    Private _menuHandlerAdded As Boolean

    ''' <summary>
    ''' Chooses the typed overload by the runtime subtype of the data context. Any other subtype
    ''' gets Nothing.
    ''' </summary>
    Private Function CreateInline(idc As ProfileSectionPropertyEditorPresenter.InlineDataContext, Optional position As TextPointer = Nothing) As InlineUIContainer
        If TypeOf idc Is ProfileSectionPropertyEditorPresenter.SettingDataContext Then
            Return CreateInline(DirectCast(idc, ProfileSectionPropertyEditorPresenter.SettingDataContext), position)
        ElseIf TypeOf idc Is ProfileSectionPropertyEditorPresenter.EnvironmentVariableDataContext Then
            Return CreateInline(DirectCast(idc, ProfileSectionPropertyEditorPresenter.EnvironmentVariableDataContext), position)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a rounded token that reads "setting:" followed by the setting name in bold. When the
    ''' context has no Setting, it shows "(?)" and the tooltip says the setting is unknown.
    ''' </summary>
    Private Function CreateInline(sdc As ProfileSectionPropertyEditorPresenter.SettingDataContext, Optional position As TextPointer = Nothing) As InlineUIContainer

        Dim setting = sdc.Setting

        Dim border = New Border
        border.BorderThickness = New Thickness(1.0)
        border.CornerRadius = New CornerRadius(5.0)
        border.Background = Brushes.LightBlue

        Dim block As New TextBlock()
        border.Child = block
        block.Inlines.Add(New Run("setting:"))
        Dim bold As New Bold()
        If setting Is Nothing Then
            bold.Inlines.Add(New Run("(?)"))
        Else
            bold.Inlines.Add(New Run(setting.Name))
        End If
        block.Inlines.Add(bold)
        block.VerticalAlignment = VerticalAlignment.Bottom

        ' Only the format "not" turns the token red. Every other format keeps the light blue
        ' background.
        Dim f = Format(sdc.Format)
        ' For example, the "Not X" item that the menu builds for a Boolean setting carries Format
        ' "not", so its token is drawn red instead of light blue.
        Select Case f
            Case "not"
                border.Background = Brushes.Red
        End Select

        Dim iuic As InlineUIContainer
        ' Without a position, the container is created detached and left for the caller to place.
        ' With a position, the constructor inserts it into the document at that point.
        If position Is Nothing Then
            iuic = New InlineUIContainer(border)
        Else
            iuic = New InlineUIContainer(border, position)
        End If

        If setting Is Nothing Then
            iuic.ToolTip = "Unknown setting"
        Else
            iuic.ToolTip = $"Setting {setting.Name}"
        End If

        iuic.Child = border
        ' The data context stays attached to the container, so the token carries its setting and
        ' format in the document.
        iuic.DataContext = sdc
        iuic.BaselineAlignment = BaselineAlignment.Center
        Return iuic

    End Function

    ''' <summary>
    ''' Builds a light green token that reads "$env:" followed by the variable name in bold.
    ''' IsSecret does not change how the token looks.
    ''' </summary>
    Private Function CreateInline(evdc As ProfileSectionPropertyEditorPresenter.EnvironmentVariableDataContext, Optional position As TextPointer = Nothing) As InlineUIContainer
        Dim border = New Border
        border.BorderThickness = New Thickness(1.0)
        border.CornerRadius = New CornerRadius(5.0)
        border.Background = Brushes.LightGreen

        Dim block As New TextBlock()
        block.Inlines.Add(New Run("$env:"))
        Dim bold As New Bold()
        bold.Inlines.Add(New Run(evdc.VariableName))
        block.Inlines.Add(bold)
        block.VerticalAlignment = VerticalAlignment.Bottom

        border.Child = block

        Dim iuic As InlineUIContainer
        If position Is Nothing Then
            iuic = New InlineUIContainer(border)
        Else
            iuic = New InlineUIContainer(border, position)
        End If

        iuic.ToolTip = $"Environment Variable {evdc.VariableName}"
        iuic.DataContext = evdc
        iuic.BaselineAlignment = BaselineAlignment.Center
        Return iuic

    End Function

    Private Sub ProfileSectionPropertyEditorView_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles MyBase.DataContextChanged

        ' A null new value leaves the previous presenter and document in place.
        If e.NewValue IsNot Nothing Then
            _prop = TryCast(e.NewValue, ProfileSectionPropertyEditorPresenter)

            If TypeOf _prop Is ProfileSectionPropertyStringEditorPresenter Then
                ' Only string presenters can turn on multiline. The height is set to 100 when
                ' Return is accepted, but it is not reset when a later presenter is single-line.
                RichTextBox.AcceptsReturn = DirectCast(_prop, ProfileSectionPropertyStringEditorPresenter).IsMultiline
                If RichTextBox.AcceptsReturn Then
                    RichTextBox.Height = 100
                End If
            End If

            ' The menu depends on the presenter's section and settings. Clearing it here makes the
            ' next right-click rebuild it for the new presenter.
            RichTextBox.ContextMenu = Nothing
            If Not _menuHandlerAdded Then
            _menuHandlerAdded = True
            ' PreviewMouseDown runs before the RichTextBox opens its context menu, so the menu is
            ' built on the first right-click and then reused until the DataContext changes again.
            AddHandler RichTextBox.PreviewMouseDown, Sub(o As Object, e2 As MouseButtonEventArgs)
                                                         If e2.ChangedButton = MouseButton.Right Then
                                                             If RichTextBox.ContextMenu Is Nothing Then
                                                                 RichTextBox.ContextMenu = CreateContextMenu()
                                                             End If
                                                         End If
                                                     End Sub
            End If

            ReadFromProperty()

        End If

    End Sub

    ''' <summary>
    ''' Always adds Cut, Copy and Paste. It then adds an environment variable submenu when the root
    ''' section has any, and a setting submenu when the section was created by a feature and there
    ''' are linkable settings.
    ''' </summary>
    Private Function CreateContextMenu() As ContextMenu
        Dim contextMenu As New ContextMenu

        ' Character menu items
        contextMenu.Items.Add(New MenuItem() With {.Header = "Cut", .Command = ApplicationCommands.Cut})
        contextMenu.Items.Add(New MenuItem() With {.Header = "Copy", .Command = ApplicationCommands.Copy})
        contextMenu.Items.Add(New MenuItem() With {.Header = "Paste", .Command = ApplicationCommands.Paste})

        ' Find the root section in the property of the presenter
        Dim rootSection = _prop.Property?.Section?.RootSection
        If rootSection IsNot Nothing Then

            ' Look for environment variables
            Dim environmentVariables = rootSection.Environments.FindChildren(Of EnvironmentVariableSectionBase)(Nothing)
            If environmentVariables.Count > 0 Then

                ' Distinct removes repeats of the same name with the same secret flag. A name that
                ' is both secret and not secret stays as two entries. The tuples sort by name,
                ' then by flag: ("B",False),("A",True),("A",True) becomes ("A",True),("B",False).
                Dim environmentVariableAndIsSecret = (From ev In environmentVariables
                                                      Select (ev.Name, TypeOf ev Is EnvironmentSecretSection)).Distinct().OrderBy(Function(n) n)

                Dim menuItem As MenuItem
                menuItem = New MenuItem With {.Header = "Insert Environment Variable"}
                menuItem.Icon = New Icon With {.IconName = "EnvironmentSection"}
                contextMenu.Items.Add(menuItem)

                For Each evtuple In environmentVariableAndIsSecret
                    Dim icon As New Icon
                    If evtuple.Item2 Then
                        icon.IconName = "EnvironmentSecretSection"
                    Else
                        icon.IconName = "EnvironmentVariableSection"
                    End If

                    ' Menu item with an env var data context
                    Dim environmentVariableMenuItem As New MenuItem() With {.Header = evtuple.Item1, .Icon = icon, .DataContext = New ProfileSectionPropertyEditorPresenter.EnvironmentVariableDataContext With {.VariableName = evtuple.Item1, .IsSecret = evtuple.Item2}}
                    ' GetInsertionPosition moves the caret to a point where an inline can legally
                    ' go. The caret is then put after the new token, and WriteToProperty commits
                    ' at once instead of waiting for LostFocus.
                    AddHandler environmentVariableMenuItem.Click, Sub(o As Object, e2 As RoutedEventArgs)
                                                                      ' Insert the environment inline at the caret location
                                                                      Dim environmentVariableDataContext = DirectCast(DirectCast(o, MenuItem).DataContext, ProfileSectionPropertyEditorPresenter.EnvironmentVariableDataContext)
                                                                      Dim caretPosition = RichTextBox.CaretPosition
                                                                      caretPosition = caretPosition.GetInsertionPosition(LogicalDirection.Forward)
                                                                      Dim inline = CreateInline(environmentVariableDataContext, caretPosition)
                                                                      RichTextBox.CaretPosition = inline.ElementEnd
                                                                      RichTextBox.Focus()  ' To avoid clicking in another menu
                                                                      WriteToProperty()
                                                                  End Sub
                    menuItem.Items.Add(environmentVariableMenuItem)
                Next
            End If

            ' Without a feature that created the section, there is no setting submenu, even if
            ' linkable settings exist.
            If _prop.Property?.Section?.CreatedByFeature IsNot Nothing Then
                ' One handler is shared by every setting item. It tells them apart only by the
                ' DataContext of the clicked MenuItem.
                Dim clickSetting = Sub(o As Object, e2 As RoutedEventArgs)
                                       ' Insert the setting inline at the caret location
                                       Dim settingDataContext = DirectCast(DirectCast(o, MenuItem).DataContext, ProfileSectionPropertyEditorPresenter.SettingDataContext)
                                       Dim caretPosition = RichTextBox.CaretPosition
                                       caretPosition = caretPosition.GetInsertionPosition(LogicalDirection.Forward)
                                       Dim inline = CreateInline(settingDataContext, caretPosition)
                                       RichTextBox.CaretPosition = inline.ElementEnd
                                       RichTextBox.Focus()  ' To avoid clicking in another menu
                                       WriteToProperty()
                                   End Sub

                If _prop.LinkableSettings.Count > 0 Then
                    Dim menuItem = New MenuItem With {.Header = "Insert Setting"}
                    menuItem.Icon = New Icon With {.IconName = "EnvironmentSection"}
                    contextMenu.Items.Add(menuItem)

                    For Each setting In _prop.LinkableSettings

                        Dim linkSettingdataContext = New ProfileSectionPropertyEditorPresenter.SettingDataContext With {.Setting = setting}
                        Dim linkSettingMenuItem = New MenuItem With {.Header = setting.Name, .DataContext = linkSettingdataContext}
                        AddHandler linkSettingMenuItem.Click, clickSetting
                        linkSettingMenuItem.ToolTip = $"Link to setting {setting.Name}"
                        menuItem.Items.Add(linkSettingMenuItem)

                        ' Boolean settings also get a negated entry whose Format is "not", which
                        ' CreateInline draws in red.
                        If setting.Type = GetType(Boolean) Then

                            ' Because we copy the setting data context, mutations do not affect other
                            ' menu items of linkSettingdataContext
                            linkSettingdataContext = New ProfileSectionPropertyEditorPresenter.SettingDataContext With {.Setting = setting, .Format = "not"}
                            linkSettingMenuItem = New MenuItem With {.Header = $"Not {setting.Name}", .DataContext = linkSettingdataContext}
                            AddHandler linkSettingMenuItem.Click, clickSetting
                            linkSettingMenuItem.ToolTip = $"Link to setting {setting.Name}"
                            menuItem.Items.Add(linkSettingMenuItem)

                        End If
                    Next
                End If
            End If
        End If
        Return contextMenu
    End Function

    ''' <summary>
    ''' Any outside change to the value or expression reloads the document. Changes raised during
    ''' WriteToProperty are ignored through _changingText.
    ''' </summary>
    Private Sub _prop_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles _prop.PropertyChanged
        Select Case e.PropertyName
            Case "TypedValue", "Expression"
                ReadFromProperty()
        End Select
    End Sub

    ''' <summary>
    ''' Leaving the editor commits the typed text to the presenter's Expression.
    ''' </summary>
    Private Sub RichTextBox_LostFocus(sender As Object, e As RoutedEventArgs) Handles RichTextBox.LostFocus
        WriteToProperty()
    End Sub

    Private Sub ReadFromProperty()
        If _changingText Then
            Exit Sub
        End If
        ' The document's first block must be a Paragraph, or DirectCast throws. This paragraph is
        ' reused as the single target for the presenter.
        Dim paragraph = DirectCast(RichTextBox.Document.Blocks.First, Paragraph)
        Try
            _changingText = True

            ' ToArray takes a snapshot first, because removing blocks from the live collection
            ' while enumerating it would fail.
            For Each b In RichTextBox.Document.Blocks.ToArray
                If b IsNot RichTextBox.Document.Blocks.First Then
                    RichTextBox.Document.Blocks.Remove(b)
                End If
            Next
            paragraph.Inlines.Clear()

            ' The presenter fills the paragraph and calls back into CreateInline to build each
            ' token.
            _prop.WriteToParagraph(paragraph, AddressOf CreateInline)

        Finally
            _changingText = False
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing until a presenter is set. Each paragraph is turned back into text by the
    ''' presenter, and the paragraphs are joined with CRLF, with no newline after the last one. For
    ''' example, paragraphs "a" and "b" give "a" &amp; vbCrLf &amp; "b".
    ''' </summary>
    Private Sub WriteToProperty()
        If _prop IsNot Nothing AndAlso Not _changingText Then
            Try
                _changingText = True
                ' Traverse the document
                Dim sb As New StringBuilder
                ' Every block is expected to be a Paragraph, because the loop variable casts each
                ' block.
                For Each p As Paragraph In RichTextBox.Document.Blocks
                    sb.Append(_prop.ReadFromParagraph(p))
                    If p IsNot RichTextBox.Document.Blocks.LastBlock Then
                        sb.Append(vbCrLf)
                    End If
                Next

                ' If the presenter raises PropertyChanged for Expression here, the handler's
                ' ReadFromProperty returns early, because the flag is still set.
                _prop.Expression = sb.ToString

            Finally
                _changingText = False
            End Try
        End If
    End Sub

    Private Sub ProfileSectionPropertyStringEditorView_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        ' The copying handler writes a trace line and marks the event handled, so handlers further
        ' along the route do not see it.
        Me.[AddHandler](DataObject.CopyingEvent, New DataObjectCopyingEventHandler(Sub(o As Object, e2 As DataObjectCopyingEventArgs)
                                                                                       Trace.WriteLine("Copying")
                                                                                       e2.Handled = True
                                                                                   End Sub))
    End Sub

    ''' <summary>
    ''' Pastes only plain text. If the clipboard has no text, nothing is pasted.
    ''' </summary>
    Private Sub RichTextBox_Paste_Executed(sender As Object, e As ExecutedRoutedEventArgs)

        ' Clipboard calls can throw. Any exception is caught and traced, and nothing is pasted.
        Try
            ' We only want to paste text.
            If String.IsNullOrEmpty(Clipboard.GetText()) Then
                Exit Sub
            End If

            ' That will make sure the new format will be plain text anyway. This is much cleaner.
            Clipboard.SetText(CStr(Clipboard.GetData("Text")), TextDataFormat.Text)

            ' Then paste like normal.
            RichTextBox.Paste()
        Catch ex As Exception
            ' Clipboard access may throw OLE exceptions, so we have to handle them.
            Trace.TraceError("Failed to get text from clipboard.")
        End Try

    End Sub

End Class

' Edits a string property of a profile section in a RichTextBox that shows plain text alongside
' inline chips standing for environment variables and feature settings. The presenter set as
' DataContext draws its value into the first paragraph through WriteToParagraph, using
' CreateInline to build the chips. ReadFromParagraph turns each paragraph back into text, which
' becomes the presenter's Expression. Text is written back on lost focus and after each chip
' insertion, and presenter changes to TypedValue or Expression redraw the document. The
' _changingText flag stops these two directions from feeding back into each other, and a
' right-click builds a context menu for clipboard commands and chip insertion.
Imports System.Activities.Statements
Imports System.ComponentModel
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media
Imports SolbeLia.ObveVik
Imports SolbeLia.ProfileEditor
Imports SolbeLia.ProfileEditor.ProfileSectionPropertyEditorPresenter

Public Class ProfileSectionPropertyStringEditorView

    ''' <summary>
    ''' The current presenter, read by the context menu and both read/write paths; WithEvents lets
    ''' _prop_PropertyChanged follow whichever presenter is assigned.
    ''' </summary>
    Private WithEvents _prop As ProfileSectionPropertyEditorPresenter

    ''' <summary>
    ''' Guards the PreviewMouseDown subscription so it is attached once, however often the
    ''' DataContext changes.
    ''' </summary>
    Private _previewMouseHandlerAdded As Boolean

    ''' <summary>
    ''' Chip factory passed to WriteToParagraph: dispatches on the runtime type and returns Nothing
    ''' for any other InlineDataContext.
    ''' </summary>
    Private Function CreateInline(ByVal idc As InlineDataContext, Optional ByVal position As TextPointer = Nothing) As InlineUIContainer
        If TypeOf idc Is SettingDataContext Then
            Return CreateInline(TryCast(idc, SettingDataContext), position)
        ElseIf TypeOf idc Is EnvironmentVariableDataContext Then
            Return CreateInline(TryCast(idc, EnvironmentVariableDataContext), position)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a rounded light-blue chip reading "setting:" plus the setting name in bold; when
    ''' position is given, the WPF constructor inserts the chip there, otherwise it is left
    ''' unattached for the caller to place.
    ''' </summary>
    Private Function CreateInline(ByVal sdc As SettingDataContext, Optional ByVal position As TextPointer = Nothing) As InlineUIContainer
        Dim setting As FeatureSettingSection = sdc.Setting
        Dim br As New Border With {.BorderThickness = New Thickness(1), .CornerRadius = New CornerRadius(5), .Background = Brushes.LightBlue}
        Dim tb As New TextBlock
        br.Child = tb
        tb.Inlines.Add(New Run("setting:"))
        Dim bold As New Bold
        ' A missing setting still yields a chip, shown as "(?)" with an "Unknown setting" tooltip.
        If setting Is Nothing Then
            bold.Inlines.Add(New Run("(?)"))
        Else
            bold.Inlines.Add(New Run(setting.Name))
        End If
        tb.Inlines.Add(bold)
        tb.VerticalAlignment = VerticalAlignment.Bottom
        ' Format "not" marks a negated Boolean link and turns the chip red; any other format keeps
        ' light blue.
        Select Case sdc.Format
            Case "not" : br.Background = Brushes.Red
            Case Else
        End Select
        Dim iiu As InlineUIContainer
        If position Is Nothing Then
            iiu = New InlineUIContainer(br)
        Else
            iiu = New InlineUIContainer(br, position)
        End If
        If setting Is Nothing Then
            iiu.ToolTip = "Unknown setting"
        Else
            iiu.ToolTip = String.Format("Setting {0}", setting.Name)
        End If

        iiu.Child = br
        ' The chip keeps the data context it was built from as its DataContext.
        iiu.DataContext = sdc
        iiu.BaselineAlignment = BaselineAlignment.Center
        Return iiu
    End Function

    ''' <summary>
    ''' Same chip layout as the setting overload, but green with a "$env:" prefix and no null case,
    ''' since VariableName is used directly.
    ''' </summary>
    Private Function CreateInline(ByVal evdc As EnvironmentVariableDataContext, Optional ByVal position As TextPointer = Nothing) As InlineUIContainer
        Dim br As New Border With {.BorderThickness = New Thickness(1), .CornerRadius = New CornerRadius(5), .Background = Brushes.LightGreen}
        Dim tb As New TextBlock
        tb.Inlines.Add(New Run("$env:"))
        Dim bold As New Bold
        bold.Inlines.Add(New Run(evdc.VariableName))
        tb.Inlines.Add(bold)
        tb.VerticalAlignment = VerticalAlignment.Bottom
        br.Child = tb
        Dim iiu As InlineUIContainer
        If position Is Nothing Then
            iiu = New InlineUIContainer(br)
        Else
            iiu = New InlineUIContainer(br, position)
        End If
        iiu.ToolTip = String.Format("Environment Variable {0}", evdc.VariableName)
        iiu.DataContext = evdc
        iiu.BaselineAlignment = BaselineAlignment.Center
        Return iiu
    End Function

    Private Sub ProfileSectionPropertyEditorView_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
        ' A cleared DataContext is ignored, so _prop keeps the previous presenter.
        If e.NewValue Is Nothing Then Return
        _prop = TryCast(e.NewValue, ProfileSectionPropertyEditorPresenter)
        If TypeOf _prop Is ProfileSectionPropertyStringEditorPresenter Then
            ' Only the multiline string presenter enables Enter, and then the box gets a fixed
            ' height of 100.
            RichTextBox.AcceptsReturn = CType(_prop, ProfileSectionPropertyStringEditorPresenter).IsMultiline
            If RichTextBox.AcceptsReturn Then
                RichTextBox.Height = 100
            End If
        End If
        ' Drops any menu built for the previous presenter so the next right-click rebuilds it from
        ' the new one.
        RichTextBox.ContextMenu = Nothing
        If Not _previewMouseHandlerAdded Then
            _previewMouseHandlerAdded = True
            AddHandler RichTextBox.PreviewMouseDown, Sub(o As Object, e2 As MouseButtonEventArgs)
                                                         ' The menu is built lazily on the first right button
                                                         ' press and reused until the DataContext changes
                                                         ' again; the handler reads _prop at click time, not
                                                         ' at subscription time.
                                                         If e2.ChangedButton = MouseButton.Right AndAlso RichTextBox.ContextMenu Is Nothing Then
                                                             RichTextBox.ContextMenu = CreateContextMenu()
                                                         End If
                                                     End Sub
        End If
        ReadFromProperty()
    End Sub

    Private Function CreateContextMenu() As ContextMenu
        Dim cm As New ContextMenu
        cm.Items.Add(New MenuItem With {.Header = "Cut", .Command = ApplicationCommands.Cut})
        cm.Items.Add(New MenuItem With {.Header = "Copy", .Command = ApplicationCommands.Copy})
        cm.Items.Add(New MenuItem With {.Header = "Paste", .Command = ApplicationCommands.Paste})
        ' Environment variables come from the root section's Environments tree; without a root
        ' section the submenu is omitted.
        Dim rs As RootSection = _prop.Property?.Section?.RootSection
        If rs IsNot Nothing Then
            Dim list = DirectCast(rs.Environments, ProfileSection).FindChildren(Of EnvironmentVariableSectionBase)()
            If list.Count > 0 Then
                ' Pairs are deduplicated on name and secret flag together, then sorted by name and
                ' then flag, so a name defined both as secret and not, e.g. ("KEY", False) and
                ' ("KEY", True), gives two entries.
                Dim evl = list.Select(Function(ev) (ev.Name, TypeOf ev Is EnvironmentSecretSection)).Distinct.OrderBy(Function(n) n)
                Dim insert As New MenuItem With {.Header = "Insert Environment Variable"}
                cm.Items.Add(insert)
                For Each ev As (String, Boolean) In evl
                    Dim mi As New MenuItem With {.Header = ev.Item1, .DataContext = New EnvironmentVariableDataContext With {.VariableName = ev.Item1, .IsSecret = ev.Item2}}
                    AddHandler mi.Click, Sub(o As Object, e2 As RoutedEventArgs)
                                             Dim idc As EnvironmentVariableDataContext = TryCast(CType(o, MenuItem).DataContext, EnvironmentVariableDataContext)
                                             ' The caret is moved forward to a valid insertion
                                             ' position before the chip is inserted there; the
                                             ' caret then goes past the chip and focus returns
                                             ' from the menu.
                                             Dim pos As TextPointer = RichTextBox.CaretPosition
                                             pos = pos.GetInsertionPosition(LogicalDirection.Forward)
                                             Dim iiu = CreateInline(idc, pos)
                                             RichTextBox.CaretPosition = iiu.ElementEnd
                                             RichTextBox.Focus()

                                             ' Commits at once so Expression includes the new chip
                                             ' without waiting for LostFocus.
                                             WriteToProperty()
                                         End Sub


                    insert.Items.Add(mi)
                Next
            End If
        End If
        ' Setting links are offered only for sections created by a feature, and only when the
        ' presenter lists linkable settings.
        If _prop.Property?.Section?.CreatedByFeature IsNot Nothing Then
            Dim add_item As Action(Of MenuItem, FeatureSettingSection) =
            Sub(item, setting)
                Dim idc As New SettingDataContext With {.Setting = setting}
                Dim milink As New MenuItem With {.Header = setting.Name, .DataContext = idc}
                AddHandler milink.Click, Sub(o As Object, e2 As RoutedEventArgs)
                                             Dim sdc As SettingDataContext = TryCast(CType(o, MenuItem).DataContext, SettingDataContext)
                                             Dim pos As TextPointer = RichTextBox.CaretPosition
                                             pos = pos.GetInsertionPosition(LogicalDirection.Forward)
                                             Dim iiu = CreateInline(sdc, pos)
                                             RichTextBox.CaretPosition = iiu.ElementEnd
                                             RichTextBox.Focus()

                                             WriteToProperty()
                                         End Sub
                milink.ToolTip = "Link to setting " & setting.Name
                item.Items.Add(milink)
                ' Boolean settings get a second entry with Format "not", drawn as a red chip.
                If setting.Type = GetType(Boolean) Then
                    idc = New SettingDataContext With {.Setting = setting, .Format = "not"}
                    milink = New MenuItem With {.Header = "Not " & setting.Name, .DataContext = idc}
                    AddHandler milink.Click, Sub(o As Object, e2 As RoutedEventArgs)
                                                 Dim sdc As SettingDataContext = TryCast(CType(o, MenuItem).DataContext, SettingDataContext)
                                                 Dim pos As TextPointer = RichTextBox.CaretPosition
                                                 pos = pos.GetInsertionPosition(LogicalDirection.Forward)
                                                 Dim iiu = CreateInline(sdc, pos)
                                                 RichTextBox.CaretPosition = iiu.ElementEnd
                                                 RichTextBox.Focus()

                                                 WriteToProperty()
                                             End Sub
                    milink.ToolTip = "Link to setting " & setting.Name
                    item.Items.Add(milink)
                End If
            End Sub
            If _prop.LinkableSettings.Count > 0 Then
                Dim insert As New MenuItem With {.Header = "Insert Setting"}
                cm.Items.Add(insert)
                For Each setting In _prop.LinkableSettings
                    add_item(insert, setting)
                Next
            End If

        End If

        Return cm

    End Function

    ''' <summary>
    ''' Only value or expression changes redraw the document; other presenter properties are
    ''' ignored.
    ''' </summary>
    Private Sub _prop_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _prop.PropertyChanged
        Select Case e.PropertyName
            Case "TypedValue", "Expression"
                ReadFromProperty()
        End Select
    End Sub


    ''' <summary>
    ''' Losing focus is the main point where typed text is committed to the presenter.
    ''' </summary>
    Private Sub RichTextBox_LostFocus(sender As Object, e As RoutedEventArgs) Handles RichTextBox.LostFocus
        WriteToProperty()
    End Sub

    ''' <summary>
    ''' Set while either direction is running, so the PropertyChanged raised by setting Expression
    ''' in WriteToProperty does not rebuild the document being read.
    ''' </summary>
    Private _changingText As Boolean

    Private Sub ReadFromProperty()
        If _changingText Then
            Exit Sub
        End If
        Try
            _changingText = True
            ' Every block but the first is removed, and the first paragraph is cleared and
            ' refilled, so the presenter always renders into a single paragraph.
            For Each bl As Block In RichTextBox.Document.Blocks.ToArray
                If bl IsNot RichTextBox.Document.Blocks.First Then
                    RichTextBox.Document.Blocks.Remove(bl)
                End If
            Next
            Dim p As Paragraph = RichTextBox.Document.Blocks.FirstOrDefault
            If p IsNot Nothing Then
                p.Inlines.Clear()
                _prop.WriteToParagraph(p, Function(a) CreateInline(a))
            End If
        Finally
            _changingText = False
        End Try
    End Sub

    ''' <summary>
    ''' Joins each paragraph's text with CRLF between paragraphs but not after the last, e.g.
    ''' paragraphs "a" and "b" give "a" &amp; vbCrLf &amp; "b"; it does nothing without a presenter
    ''' or while a read is in progress.
    ''' </summary>
    Private Sub WriteToProperty()
        If _prop IsNot Nothing AndAlso _changingText = False Then
            Try
                _changingText = True
                Dim sb As New StringBuilder
                For Each p As Paragraph In RichTextBox.Document.Blocks
                    sb.Append(_prop.ReadFromParagraph(p))
                    If p IsNot RichTextBox.Document.Blocks.LastBlock Then
                        sb.Append(vbCrLf)
                    End If
                Next
                _prop.Expression = sb.ToString
            Finally
                _changingText = False
            End Try
        End If

    End Sub

    Private Sub ProfileSectionPropertyStringEditorView_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Copying events raised inside this view are marked handled here, with only a trace line
        ' written.
        Me.AddHandler(DataObject.CopyingEvent, New DataObjectCopyingEventHandler(Sub(o As Object, e2 As DataObjectCopyingEventArgs)
                                                                                     Trace.WriteLine("Copying")
                                                                                     e2.Handled = True
                                                                                 End Sub))

    End Sub


    Private Sub RichTextBox_Paste_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Try
            ' An empty clipboard leaves the box unchanged.
            If String.IsNullOrEmpty(Clipboard.GetText) Then
                Return
            End If
            ' The intent is to force the paste to be unformatted text.
            ' This seems to work for the purposes of this control.
            Clipboard.SetText(CStr(Clipboard.GetData("Text")), TextDataFormat.Text)
            ' Pastes from the clipboard after its contents were replaced with their plain text;
            ' any exception is traced and the paste is skipped.
            RichTextBox.Paste()
        Catch ex As Exception
            Trace.TraceError("Failed to get text from clipboard.")

        End Try
    End Sub

End Class

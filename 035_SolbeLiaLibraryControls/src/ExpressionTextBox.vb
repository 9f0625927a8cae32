' Rich text box for editing an Expression: a sequence of parts where text parts show as runs and
' other parts as inline boxes. Setting the Expression string or Service reparses the string into
' _value through Service and rebuilds the document via ExpressionViewHelper. Typing works the
' other way: it rebuilds _value from the document's inlines and writes it back to Expression as
' ValueUpdateMode allows. Copy and cut put text on the clipboard with each part written as
' ";expression;". Paste and AddPart splice text into that same form and reparse the whole content
' through Service.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Linq
Imports System.Runtime.CompilerServices
Imports System.Text

Public Class ExpressionTextBox : Inherits RichTextBox : Implements INotifyPropertyChanged


    ''' <summary>
    ''' Parsed form of the content; the Expression property holds its string form from
    ''' GetExpression.
    ''' </summary>
    Private _value As Expression
    ''' <summary>
    ''' Set while ExpressionViewHelper rebuilds the document, so the TextChanged handler does not
    ''' read a half-built document back into _value.
    ''' </summary>
    Private _isUpdatingDocument As Boolean

    Public Shared ReadOnly ServiceProperty As DependencyProperty = DependencyProperty.Register("Service", GetType(IExpressionService), GetType(ExpressionTextBox), New PropertyMetadata(Nothing))
    Public Shared ReadOnly ExpressionProperty As DependencyProperty = DependencyProperty.Register("Expression", GetType(String), GetType(ExpressionTextBox), New PropertyMetadata(""))

    Public Sub New()
        ValueUpdateMode = RicherTextBoxValueUpdateMode.LostFocus
        _value = New Expression
        _isUpdatingDocument = False
        ' Routes clipboard commands to the handlers below so copied text keeps parts in their
        ' ";expression;" form.
        CommandManager.RegisterClassCommandBinding(GetType(ExpressionTextBox), New CommandBinding(ApplicationCommands.Copy, AddressOf OnCopy, AddressOf OnCanCopy))
        CommandManager.RegisterClassCommandBinding(GetType(ExpressionTextBox), New CommandBinding(ApplicationCommands.Cut, AddressOf OnCut, AddressOf OnCanCopy))
        CommandManager.RegisterClassCommandBinding(GetType(ExpressionTextBox), New CommandBinding(ApplicationCommands.Paste, AddressOf OnPaste, AddressOf OnCanPaste))

    End Sub

    Private Shared Sub OnCanPaste(sender As Object, e As CanExecuteRoutedEventArgs)
        ' CanExecute stays false unless the clipboard holds text and a Service is there to parse
        ' it.
        If Clipboard.ContainsData(DataFormats.Text) AndAlso DirectCast(sender, ExpressionTextBox).Service IsNot Nothing Then
            e.CanExecute = True
        End If
    End Sub

    Private Shared Sub OnPaste(sender As Object, e As ExecutedRoutedEventArgs)
        Dim tb As ExpressionTextBox = DirectCast(sender, ExpressionTextBox)
        ' Serialises everything outside the selection, so the pasted text replaces the selection
        ' and the whole content is reparsed at once.
        Dim selectionBefore = tb.GetSelectedExpression(tb, tb.Document.ContentStart, tb.Selection.Start)
        Dim selectionAfter = tb.GetSelectedExpression(tb, tb.Selection.End, tb.Document.ContentEnd)
        Dim selectionAfterOffset = tb.Document.ContentStart.GetOffsetToPosition(tb.Selection.Start)

        Dim txt = Clipboard.GetText
        Dim newExpression = selectionBefore & txt & selectionAfter
        Dim clipBoardExpression = tb.Service.ConvertToExpression(txt)
        tb._value = tb.Service.ConvertToExpression(newExpression)
        ' The caret target is the selection start's symbol offset plus, for each pasted part, its
        ' text length for text parts or 5 for any other part; pasting text "ab", one part and text
        ' "c" adds 2 + 5 + 1 = 8.
        Dim separatorLen = 5

        For Each p In clipBoardExpression
            If TypeOf p Is TextPart Then
                selectionAfterOffset += p.GetExpression.Length
            Else
                selectionAfterOffset += separatorLen
            End If
        Next

        tb.UpdateDocument()

        ' Queued on the dispatcher so it runs after this handler returns; GetPositionAtOffset
        ' gives null for an offset beyond the document, and then the caret is left alone.
        tb.Dispatcher.BeginInvoke(Sub()

                                      Dim tp = tb.Document.ContentStart.GetPositionAtOffset(selectionAfterOffset)
                                      If tp IsNot Nothing Then
                                          tb.CaretPosition = tp
                                      End If
                                  End Sub)
    End Sub

    Private Shared Sub OnCanCopy(sender As Object, e As CanExecuteRoutedEventArgs)
        Dim tb = DirectCast(sender, ExpressionTextBox)
        ' Shared by Copy and Cut: both need an enabled box and a non-empty selection.
        e.CanExecute = tb.IsEnabled And Not (tb.Selection.IsEmpty)
    End Sub


    Private Shared Sub OnCut(sender As Object, e As ExecutedRoutedEventArgs)
        Dim tb = DirectCast(sender, ExpressionTextBox)
        ' Serialised before Cut removes the selection; setting the clipboard afterwards replaces
        ' whatever Cut placed there with the ";expression;" form.
        Dim selection = tb.GetSelectedExpression(tb, tb.Selection.Start, tb.Selection.End)
        tb.Cut()
        Clipboard.SetText(selection)
    End Sub

    ''' <summary>
    ''' Returns the plain text between start and end, with each fully enclosed part box replaced by
    ''' ";" &amp; its expression &amp; ";". TextPointer offsets also count element boundaries, so
    ''' separatorlen subtracts those extra symbols: 4 for the first part when start is the document
    ''' start, 2 otherwise, then 4 more for each later part.
    ''' </summary>
    Private Function GetSelectedExpression(tb As ExpressionTextBox, start As TextPointer, [end] As TextPointer) As String
        Dim textRange As New TextRange(start, [end])
        Dim selection = textRange.Text
        If String.IsNullOrEmpty(selection) Then Return selection
        Dim replacements As New List(Of Tuple(Of Integer, String))

        Dim separatorlen = 2
        Dim separatorStart = 4
        ' A start at the document end gives an empty result.
        If start.DocumentEnd.GetOffsetToPosition(start) = 0 Then Return String.Empty

        If start.DocumentStart.GetOffsetToPosition(start) = 0 Then
            separatorlen = 4
        End If

        For Each block In tb.Document.Blocks
            Dim p = TryCast(block, Paragraph)
            If p Is Nothing Then Continue For
            For Each inline In p.Inlines
                If textRange.Contains(inline.ContentStart) And textRange.Contains(inline.ContentEnd) AndAlso TypeOf (inline) Is InlineUIContainer Then
                    Dim pdc = TryCast(DirectCast(inline, InlineUIContainer).DataContext, ExpressionPartDataContext)
                    If pdc Is Nothing Then Continue For

                    Dim replaceText = ";" & pdc.Part.GetExpression() & ";"
                    ' Example: in a document of run "ab" then a part, the part's content starts 6
                    ' symbols from the document start (paragraph open, run open, two characters,
                    ' run close, box open), so its index is 6 − 4 = 2, right after "ab".
                    Dim index = start.GetOffsetToPosition(inline.ContentStart) - separatorlen

                    replacements.Add(New Tuple(Of Integer, String)(index, replaceText))
                    separatorlen += separatorStart

                End If
            Next
        Next

        If replacements.Count = 0 Then Return selection
        Dim b As New StringBuilder
        Dim i = 0
        For Each t In replacements
            If t.Item1 > 0 Then
                ' Copies the text between the previous cut point and this part's index; the next
                ' copy resumes at index + 1, so one character at the index is replaced by the
                ' marker.
                b.Append(selection.Substring(i, t.Item1 - i))
            End If
            b.Append(t.Item2)
            i = t.Item1 + 1
            'If we hit the end
            If i > selection.Length Then
                Exit For
            End If
        Next

        ' Appends whatever text follows the last part.
        If i > 0 And i < selection.Length Then
            b.Append(selection.Substring(i))
        End If
        Return b.ToString
    End Function


    Private Shared Sub OnCopy(sender As Object, e As ExecutedRoutedEventArgs)
        Dim tb As ExpressionTextBox = DirectCast(sender, ExpressionTextBox)
        Dim selection = tb.GetSelectedExpression(tb, tb.Selection.Start, tb.Selection.End)
        Clipboard.SetText(selection)
        e.Handled = True
    End Sub


    Public Property ValueUpdateMode As RicherTextBoxValueUpdateMode

    Public Property Service As IExpressionService
        Set(value As IExpressionService)
            MyBase.SetValue(ServiceProperty, value)

        End Set
        Get
            Return DirectCast(MyBase.GetValue(ServiceProperty), IExpressionService)

        End Get
    End Property

    Public Property Expression As String
        Get
            Return CStr(MyBase.GetValue(ExpressionProperty))
        End Get
        Set(value As String)
            MyBase.SetValue(ExpressionProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Inserts vp at the caret: it serialises the text on each side, puts ";expression;" between,
    ''' reparses through Service and rebuilds the document. NotifyValueChange then writes the new
    ''' string to Expression unless ValueUpdateMode is None.
    ''' </summary>
    Public Sub AddPart(vp As ExpressionPart)
        ' Save current caret position.
        Dim replaceIndex = Document.ContentStart.GetOffsetToPosition(Me.CaretPosition)
        Dim selectionBefore = GetSelectedExpression(Me, Me.Document.ContentStart, Me.CaretPosition)
        Dim selectionAfter = GetSelectedExpression(Me, Me.CaretPosition, Me.Document.ContentEnd)
        Dim separatorExpression = ";" & vp.GetExpression & ";"

        Dim newExpression = selectionBefore & separatorExpression & selectionAfter
        Me._value = Service.ConvertToExpression(newExpression)

        UpdateDocument()
        Me.NotifyValueChange()

        ' Queued on the dispatcher so it runs after this call returns; it moves the caret 3
        ' symbols beyond its old offset, and leaves it unchanged when that offset falls outside
        ' the document.
        Dispatcher.BeginInvoke(Sub()

                                   replaceIndex = replaceIndex + 3
                                   Dim tp = Me.Document.ContentStart.GetPositionAtOffset(replaceIndex, LogicalDirection.Forward)
                                   If tp IsNot Nothing Then
                                       Me.CaretPosition = tp
                                   End If
                               End Sub)

    End Sub


    Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        ' Assigning Expression from inside the control, as NotifyValueChange does, also lands here
        ' when the string changes, so the value is reparsed and the document rebuilt.
        If e.Property.Name = "Expression" Or e.Property.Name = "Service" Then
            UpdateValue()
            UpdateDocument()
        End If
    End Sub


    Private Sub UpdateValue()
        ' Without a Service the content becomes an empty Expression.
        If Service Is Nothing Then
            _value = New Expression
            Return
        End If
        _value = Service.ConvertToExpression(Me.Expression)
    End Sub

    Private Sub RicherTextBox_LostFocus(sender As Object, e As RoutedEventArgs) Handles MyBase.LostFocus
        NotifyValueChange()
    End Sub

    Private Sub NotifyValueChange()
        ' None never pushes the value; LostFocus and Always both push it here, on focus loss and
        ' after AddPart.
        If ValueUpdateMode = RicherTextBoxValueUpdateMode.None Then Return
        Expression = _value.GetExpression()
    End Sub

    Private Sub RicherTextBox_TextChanged(sender As Object, e As TextChangedEventArgs) Handles MyBase.TextChanged
        ' Skips changes made by UpdateDocument; user edits rebuild _value from the document's
        ' inlines.
        If _isUpdatingDocument = True Then Return
        ExpressionViewHelper.UpdateCollection(Me.Document, _value)
        ' Always mode also pushes on every edit, but not while read-only.
        If ValueUpdateMode = RicherTextBoxValueUpdateMode.Always AndAlso Not IsReadOnly Then
            Expression = _value.GetExpression()
        End If
    End Sub

    Private Sub UpdateDocument()
        ' Guards against reentry; Finally clears the flag even if the rebuild throws, so later
        ' edits are still read.
        If _isUpdatingDocument = True Then Return
        _isUpdatingDocument = True
        Try
            ExpressionViewHelper.UpdateDocument(Me.Document, _value)
        Finally
            _isUpdatingDocument = False
        End Try


    End Sub

    Private Sub ExpressionTextBox_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles MyBase.SizeChanged

        If Document Is Nothing Then Return
        ' Lays the document out at the control's current width.
        Document.PageWidth = ActualWidth
    End Sub

    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
End Class

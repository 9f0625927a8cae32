Imports QuaneniaSoftware.Windows.Controls.SyntaxEditor.EditActions
Imports QuaneniaSoftware.Windows.Controls.SyntaxEditor
Imports System.Windows.Input
Imports QuaneniaSoftware.Text

''' <summary>
''' Line break that gives the new line the same tab stop level as the line it was split from.
''' </summary>
Public Class CustomLineBreakAction
    Inherits InsertLineBreakAction

#Region "Private fields"

    Private Shared _command As RoutedCommand

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Gets the <see cref="RoutedCommand"/> associated with the action.
    ''' </summary>
    ''' <value>The <see cref="RoutedCommand"/> associated with the action.</value>
    ''' <returns>The <see cref="RoutedCommand"/> associated with the action.</returns>
    Public Shared ReadOnly Property Command() As RoutedCommand
        Get
            ' Created once and shared, so every binding to this command refers to the same
            ' instance.
            If _command Is Nothing Then
                _command = New RoutedCommand("CustomLineBreak", GetType(SyntaxEditor))
            End If
            Return _command
        End Get
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Executes the action on the specified view.
    ''' </summary>
    ''' <param name="view">The <see cref="IEditorView"/> on which to perform the action.</param>
    Public Overrides Sub Execute(ByVal view As IEditorView)

        ' The base action inserts the break first, so CurrentViewLine is the new line and
        ' PreviousLine is the line where the break was made.
        MyBase.Execute(view)

        Dim tabStopLevel As Integer = view.CurrentViewLine.PreviousLine.TabStopLevel
        view.CurrentViewLine.TabStopLevel = tabStopLevel

        ' The caret moves to the first non-whitespace character, after the copied indentation,
        ' rather than staying at column zero.
        Dim textPosition As TextPosition = view.CurrentViewLine.CharacterIndexToPosition(view.CurrentViewLine.FirstNonWhitespaceCharacterIndex)

        view.SyntaxEditor.Caret.Position = textPosition


    End Sub

#End Region

End Class

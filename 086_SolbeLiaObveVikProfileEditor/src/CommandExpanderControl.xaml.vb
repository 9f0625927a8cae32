' Lets the user drag a CreateXmlElementCommand out of this control as a copy. A left-button press
' records the press position and the command found in the pressed element's DataContext. A later
' move with the button still down that passes the system drag distance starts the drag. Releasing
' the button or ending a drag clears the pending command, so each drag needs a fresh press.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports SolbeLia.Library.Settings
Imports SolbeLia.Cad.ComponentProcessor

Partial Public Class CommandExpanderControl

    Inherits UserControl

    ''' <summary>
    ''' True while DoDragDrop runs, so mouse moves raised during the drag do not start a second one.
    ''' </summary>
    Private _isDragging As Boolean = False
    ''' <summary>
    ''' Set on press and cleared on release or after a drag; it stays Nothing when the pressed
    ''' element's DataContext is not a command, and then no drag can start.
    ''' </summary>
    Private _commandBeingDragged As CreateXmlElementCommand = Nothing

    Public Shared ReadOnly TitleProperty As DependencyProperty = DependencyProperty.Register("Title", GetType(String), GetType(CommandExpanderControl), New FrameworkPropertyMetadata(String.Empty))
    Public Shared ReadOnly CommandGroupsProperty As DependencyProperty = DependencyProperty.Register("CommandGroups", GetType(CommandGroupCollection), GetType(CommandExpanderControl), New FrameworkPropertyMetadata(Nothing))

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public Property Title As String
        Get
            Return GetValue(TitleProperty)
        End Get
        Set(ByVal value As String)
            SetValue(TitleProperty, value)
        End Set
    End Property

    Public Property CommandGroups As CommandGroupCollection
        Get
            Return GetValue(CommandGroupsProperty)
        End Get
        Set(ByVal value As CommandGroupCollection)
            SetValue(CommandGroupsProperty, value)
        End Set
    End Property

    Private _startPoint As Point
    Private Sub Grid_PreviewMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.LeftButton = MouseButtonState.Pressed And Not _isDragging Then
            Dim position = e.GetPosition(Me)
            ' Either axis alone can start the drag: with a 4-pixel horizontal threshold, moving
            ' from X 10 to X 15 gives 5 and qualifies even if Y is unchanged.
            If (Math.Abs(position.X - _startPoint.X) > SystemParameters.MinimumHorizontalDragDistance) _
                Or (Math.Abs(position.Y - _startPoint.Y) > SystemParameters.MinimumVerticalDragDistance) Then
                If _commandBeingDragged IsNot Nothing Then
                    _isDragging = True
                    Try
                        Dim dataObject As New DataObject(_commandBeingDragged)
                        ' DoDragDrop blocks until the drop completes or is cancelled, and the
                        ' Finally then resets the state; the returned effect is not used.
                        Dim de As DragDropEffects = DragDrop.DoDragDrop(Me, dataObject, DragDropEffects.Copy)
                    Catch ex As Exception
                        Throw
                    Finally
                        _isDragging = False
                        _commandBeingDragged = Nothing
                    End Try
                End If
            End If
        End If
    End Sub

    Private Sub Grid_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        Dim element = TryCast(sender, FrameworkElement)
        If element Is Nothing Then Return
        _startPoint = e.GetPosition(Me)
        _commandBeingDragged = TryCast(element.DataContext, CreateXmlElementCommand)
    End Sub

    Private Sub Grid_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        _isDragging = False
        _commandBeingDragged = Nothing
    End Sub

End Class

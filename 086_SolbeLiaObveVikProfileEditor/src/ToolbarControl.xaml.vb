' Toolbar whose items act as drag sources for new profile elements. Each item's PreviewMouseMove
' handler passes a fixed key to StartDrag. StartDrag builds the element through
' ProfileElementFactory and drags its XML text with a Move effect. Editor exposes the
' ProfileEditor for binding.
Imports Microsoft.Win32
Imports System
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Xml.Serialization
Imports SolbeLia.Library.Resources
Imports SolbeLia.Library.Settings
Imports System.Xml.Linq
Imports SolbeLia.ObveVik

Partial Public Class ToolbarControl

    Inherits UserControl

    Public Shared ReadOnly EditorProperty As DependencyProperty = DependencyProperty.Register("Editor", GetType(ProfileEditor), GetType(ToolbarControl), New FrameworkPropertyMetadata(Nothing))

    ''' <summary>
    ''' Guards StartDrag so that mouse moves raised while DoDragDrop is still running do not create
    ''' and start another drag.
    ''' </summary>
    Private _isDragging As Boolean = False
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public Property Editor As ProfileEditor
        Get
            Return DirectCast(GetValue(EditorProperty), ProfileEditor)
        End Get
        Set(ByVal value As ProfileEditor)
            SetValue(EditorProperty, value)
        End Set
    End Property

    Private Sub Button_PreviewMouseMove(ByVal sender As [Object], ByVal e As MouseEventArgs)
        StartDrag(sender, e, "Button")
    End Sub

    Private Sub ParameterLink_PreviewMouseMove(ByVal sender As [Object], ByVal e As MouseEventArgs)
        StartDrag(sender, e, "ParameterLink")
    End Sub

    Private Sub CheckBox_PreviewMouseMove(ByVal sender As [Object], ByVal e As MouseEventArgs)
        StartDrag(sender, e, "CheckBox")
    End Sub

    Private Sub RadioButton_PreviewMouseMove(ByVal sender As [Object], ByVal e As MouseEventArgs)
        StartDrag(sender, e, "RadioButton")
    End Sub

    Private Sub GroupBox_PreviewMouseMove(ByVal sender As [Object], ByVal e As MouseEventArgs)
        StartDrag(sender, e, "GroupBox")
    End Sub

    Private Sub AutoFill_PreviewMouseMove(ByVal sender As [Object], ByVal e As MouseEventArgs)
        StartDrag(sender, e, "AutoFill")
    End Sub

    Private Sub TextBox_PreviewMouseMove(ByVal sender As [Object], ByVal e As MouseEventArgs)
        StartDrag(sender, e, "TextBox")
    End Sub

    Private Sub ComboBox_PreviewMouseMove(ByVal sender As [Object], ByVal e As MouseEventArgs)
        StartDrag(sender, e, "ComboBox")
    End Sub

    Private Sub StartDrag(ByVal sender As [Object], ByVal e As MouseEventArgs, ByVal key As String)
        ' No drag distance is checked, so any move with the left button down starts the drag, even
        ' a slight movement during a click.
        If Not _isDragging And e.LeftButton = MouseButtonState.Pressed Then
            _isDragging = True
            Dim element As XElement = ProfileElementFactory.CreateProfileElement(key)
            ' The element is passed as its XML string, so the drop target receives text and has to
            ' parse it back into an element.
            Dim dataObject As New DataObject(element.ToString())
            ' The sender has to be a DependencyObject or DirectCast throws; the call blocks until
            ' the drop ends, and the flag is reset after it returns.
            Dim de As DragDropEffects = DragDrop.DoDragDrop(DirectCast(sender, DependencyObject), dataObject, DragDropEffects.Move)
            _isDragging = False
        End If
    End Sub

    Private Sub Button_Click(ByVal sender As [Object], ByVal e As RoutedEventArgs)
    End Sub

End Class

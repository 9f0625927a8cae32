Imports System.ComponentModel
Imports System.Collections.Specialized
Imports SolbeLia.Interfaces
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Data

Partial Public Class SelectionBox

#Region "Properties"

#Region "Dependcy"

    ''' <summary>
    ''' Identifies the <see cref="ActiveBorderBrush"/> dependency property.
    ''' </summary>
    Public Shared ReadOnly ActiveBorderBrushProperty As DependencyProperty = DependencyProperty.Register("ActiveBorderBrush", GetType(Media.Brush), GetType(SelectionBox), New FrameworkPropertyMetadata(Nothing))
    ''' <summary>
    ''' Gets or sets the color of border's brush when it is activated.
    ''' </summary>
    ''' <value>The color of border's brush when it is activated.</value>
    Public Property ActiveBorderBrush As Media.Brush
        Get
            Return GetActiveBorderBrush()
        End Get
        Set(value As Media.Brush)
            SetActiveBorderBrush(value)
        End Set
    End Property
    ''' <summary>
    ''' DependencyObject.GetValue throws when called off the owning thread. Other threads are
    ''' therefore sent through Dispatcher.Invoke, which blocks the caller until the UI thread has
    ''' run this same function. On the UI thread CheckAccess is true, so the call does not recurse
    ''' again. The other brush properties below follow the same pattern.
    ''' </summary>
    Private Function GetActiveBorderBrush() As Media.Brush
        If Me.CheckAccess Then
            Return DirectCast(GetValue(ActiveBorderBrushProperty), Media.Brush)
        Else
            Return DirectCast(Dispatcher.Invoke(Threading.DispatcherPriority.Normal, New Func(Of Media.Brush)(AddressOf GetActiveBorderBrush)), Media.Brush)
        End If
    End Function
    ''' <summary>
    ''' Writes are marshalled the same way, and the calling thread waits until the UI thread has
    ''' stored the value.
    ''' </summary>
    Private Sub SetActiveBorderBrush(value As Media.Brush)
        If Me.CheckAccess Then
            Me.SetValue(ActiveBorderBrushProperty, value)
        Else
            Dispatcher.Invoke(Threading.DispatcherPriority.Normal, New Action(Of Media.Brush)(AddressOf SetActiveBorderBrush), value)
        End If
    End Sub

    ''' <summary>
    ''' Identifies the <see cref="DeactiveBorderBrush"/> dependency property.
    ''' </summary>
    Public Shared ReadOnly DeactiveBorderBrushProperty As DependencyProperty = DependencyProperty.Register("DeactiveBorderBrush", GetType(Media.Brush), GetType(SelectionBox), New FrameworkPropertyMetadata(Nothing))
    ''' <summary>
    ''' Gets or sets the color of border's brush when it is deactivated.
    ''' </summary>
    ''' <value>The color of border's brush when it is deactivated.</value>
    Public Property DeactiveBorderBrush As Media.Brush
        Get
            Return GetDeactiveBorderBrush()
        End Get
        Set(value As Media.Brush)
            SetDeactiveBorderBrush(value)
        End Set
    End Property
    Private Function GetDeactiveBorderBrush() As Media.Brush
        If Me.CheckAccess Then
            Return DirectCast(GetValue(DeactiveBorderBrushProperty), Media.Brush)
        Else
            Return DirectCast(Dispatcher.Invoke(Threading.DispatcherPriority.Normal, New Func(Of Media.Brush)(AddressOf GetDeactiveBorderBrush)), Media.Brush)
        End If
    End Function
    Private Sub SetDeactiveBorderBrush(value As Media.Brush)
        If Me.CheckAccess Then
            Me.SetValue(DeactiveBorderBrushProperty, value)
        Else
            Dispatcher.Invoke(Threading.DispatcherPriority.Normal, New Action(Of Media.Brush)(AddressOf SetDeactiveBorderBrush), value)
        End If
    End Sub

    ''' <summary>
    ''' Identifies the <see cref="ActiveBackgroundBrush"/> dependency property.
    ''' </summary>
    Public Shared ReadOnly ActiveBackgroundBrushProperty As DependencyProperty = DependencyProperty.Register("ActiveBackgroundBrush", GetType(Media.Brush), GetType(SelectionBox), New FrameworkPropertyMetadata(Nothing))
    ''' <summary>
    ''' Gets or sets the value of background's brush when it is activated.
    ''' </summary>
    ''' <value>The value of background's brush when it is activated.</value>
    Public Property ActiveBackgroundBrush As Media.Brush
        Get
            Return GetActiveBackgroundBrush()
        End Get
        Set(value As Media.Brush)
            SetActiveBackgroundBrush(value)
        End Set
    End Property
    Private Function GetActiveBackgroundBrush() As Media.Brush
        If Me.CheckAccess Then
            Return DirectCast(GetValue(ActiveBackgroundBrushProperty), Media.Brush)
        Else
            Return DirectCast(Dispatcher.Invoke(Threading.DispatcherPriority.Normal, New Func(Of Media.Brush)(AddressOf GetActiveBackgroundBrush)), Media.Brush)
        End If
    End Function
    Private Sub SetActiveBackgroundBrush(value As Media.Brush)
        If Me.CheckAccess Then
            Me.SetValue(ActiveBackgroundBrushProperty, value)
        Else
            Dispatcher.Invoke(Threading.DispatcherPriority.Normal, New Action(Of Media.Brush)(AddressOf SetActiveBackgroundBrush), value)
        End If
    End Sub

    ''' <summary>
    ''' Identifies the <see cref="DeactiveBackgroundBrush"/> dependency property.
    ''' </summary>
    Public Shared ReadOnly DeactiveBackgroundBrushProperty As DependencyProperty = DependencyProperty.Register("DeactiveBackgroundBrush", GetType(Media.Brush), GetType(SelectionBox), New FrameworkPropertyMetadata(Nothing))
    ''' <summary>
    ''' Gets or sets the value of background's brush when it is deactivated.
    ''' </summary>
    ''' <value>The value of background's brush when it is deactivated.</value>
    Public Property DeactiveBackgroundBrush As Media.Brush
        Get
            Return GetDeactiveBackgroundBrush()
        End Get
        Set(value As Media.Brush)
            SetDeactiveBackgroundBrush(value)
        End Set
    End Property
    Private Function GetDeactiveBackgroundBrush() As Media.Brush
        If Me.CheckAccess Then
            Return DirectCast(GetValue(DeactiveBackgroundBrushProperty), Media.Brush)
        Else
            Return DirectCast(Dispatcher.Invoke(Threading.DispatcherPriority.Normal, New Func(Of Media.Brush)(AddressOf GetDeactiveBackgroundBrush)), Media.Brush)
        End If
    End Function
    Private Sub SetDeactiveBackgroundBrush(value As Media.Brush)
        If Me.CheckAccess Then
            Me.SetValue(DeactiveBackgroundBrushProperty, value)
        Else
            Dispatcher.Invoke(Threading.DispatcherPriority.Normal, New Action(Of Media.Brush)(AddressOf SetDeactiveBackgroundBrush), value)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' These defaults are stored as local values, which outrank style setters. A value given on the
    ''' element in XAML is applied after construction and replaces them. Alpha 255 makes each colour
    ''' fully opaque.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()
        DeactiveBackgroundBrush = Brushes.White
        DeactiveBorderBrush = New Media.SolidColorBrush(Media.Color.FromArgb(255, 136, 140, 169))
        ActiveBackgroundBrush = New SolidColorBrush(Color.FromArgb(255, 206, 231, 247))
        ActiveBorderBrush = New SolidColorBrush(Color.FromArgb(255, 100, 170, 237))
    End Sub

    ''' <summary>
    ''' This handler is wired to PreviewMouseDown on the template border. Any button pressed
    ''' anywhere in the list therefore activates the box before child controls see the press.
    ''' </summary>
    Private Sub SelectionBox_MouseDown(sender As Object, e As RoutedEventArgs)
        IsActivated = True
        ' The event is left unhandled so the press keeps routing to the scroll viewer and the
        ' items.
        e.Handled = False
    End Sub

#Region "Activate"

    ''' <summary>
    ''' Both events bubble, so a containing panel can react for all its boxes. Activated can be
    ''' raised more than once for one activation (on load and on the property change), so handlers
    ''' must tolerate repeats.
    ''' </summary>
    Public Shared ReadOnly ActivatedEvent As RoutedEvent = EventManager.RegisterRoutedEvent("Activated", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(SelectionBox))
    Public Shared ReadOnly DisactivatedEvent As RoutedEvent = EventManager.RegisterRoutedEvent("Disactivated", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(SelectionBox))

    ''' <summary>
    ''' Occurs when the SelectionBox is activated.
    ''' </summary>
    Public Custom Event Activated As RoutedEventHandler
        AddHandler(ByVal value As RoutedEventHandler)
            Me.AddHandler(ActivatedEvent, value)
        End AddHandler
        RemoveHandler(ByVal value As RoutedEventHandler)
            Me.RemoveHandler(ActivatedEvent, value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As RoutedEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event
    ''' <summary>
    ''' Occurs when the SelectionBox is disactivated.
    ''' </summary>
    Public Custom Event Disactivated As RoutedEventHandler
        AddHandler(ByVal value As RoutedEventHandler)
            Me.AddHandler(DisactivatedEvent, value)
        End AddHandler
        RemoveHandler(ByVal value As RoutedEventHandler)
            Me.RemoveHandler(DisactivatedEvent, value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As RoutedEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event

    ''' <summary>
    ''' Identifies the <see cref="IsActivated"/> dependency property.
    ''' </summary>
    Public Shared ReadOnly IsActivatedProperty As DependencyProperty = DependencyProperty.Register("IsActivated", GetType(Boolean), GetType(SelectionBox), New FrameworkPropertyMetadata(False))
    ''' <summary>
    ''' Gets or sets a value indicating whether the SelectionBox is activated.
    ''' </summary>
    ''' <value>True if the SelectionBox is activated; false if it is not.</value>
    Public Property IsActivated As Boolean
        Get
            Return GetValue(IsActivatedProperty)
        End Get
        Set(ByVal value As Boolean)
            ' The message covers the list only while the box is inactive and the message is
            ' non-empty. Opacity is used so the list keeps its layout. The message grid is not
            ' hit-testable, so clicks still reach the list border and reactivate the box.
            If (Not value) AndAlso (Not [String].IsNullOrEmpty(Message)) Then
                Me.MessageArea.Opacity = 1
                Me.SelectionListBox.Opacity = 0
            Else
                Me.MessageArea.Opacity = 0
                Me.SelectionListBox.Opacity = 1
            End If
            ' A binding or a direct SetValue skips the opacity swap above, but OnPropertyChanged
            ' applies it for those too. Setting the current value again raises no event.
            SetValue(IsActivatedProperty, value)
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Identifies the <see cref="Selections"/> dependency property.
    ''' </summary>
    Public Shared ReadOnly SelectionsProperty As DependencyProperty = DependencyProperty.Register("Selections", GetType(SelectionInfoCollection), GetType(SelectionBox), New FrameworkPropertyMetadata(Nothing))
    ''' <summary>
    ''' Gets or sets the selections watched by this SelectionBox.
    ''' </summary>
    ''' <value>The selections watched by this SelectionBox.</value>
    Public Property Selections As SelectionInfoCollection
        Get
            Return GetValue(SelectionsProperty)
        End Get
        Set(ByVal value As SelectionInfoCollection)
            SetValue(SelectionsProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Identifies the <see cref="SelectionFilter"/> dependency property.
    ''' </summary>
    Public Shared ReadOnly SelectionFilterProperty As DependencyProperty = DependencyProperty.Register("SelectionFilter", GetType(SelectionType), GetType(SelectionBox), New FrameworkPropertyMetadata(SelectionType.Unknown))
    ''' <summary>
    ''' Gets or sets the SelectionType that are watched by this SelectionBox.
    ''' </summary>
    ''' <value>The SelectionType that are watched by this SelectionBox.</value>
    Public Property SelectionFilter As SelectionType
        Get
            Return GetValue(SelectionFilterProperty)
        End Get
        Set(ByVal value As SelectionType)
            SetValue(SelectionFilterProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Identifies the <see cref="Header"/> dependency property.
    ''' </summary>
    Public Shared ReadOnly HeaderProperty As DependencyProperty = DependencyProperty.Register("Header", GetType(String), GetType(SelectionBox), New FrameworkPropertyMetadata([String].Empty))
    ''' <summary>
    ''' Gets or sets the Header to be displayed.
    ''' </summary>
    ''' <value>The Header to be displayed.</value>
    Public Property Header As String
        Get
            Return GetValue(HeaderProperty)
        End Get
        Set(ByVal value As String)
            SetValue(HeaderProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Identifies the <see cref="Message"/> dependency property.
    ''' </summary>
    Public Shared ReadOnly MessageProperty As DependencyProperty = DependencyProperty.Register("Message", GetType(String), GetType(SelectionBox), New FrameworkPropertyMetadata([String].Empty))
    ''' <summary>
    ''' Gets or sets the message to be displayed instead of the list of selections when the selectionbox is deactivated.
    ''' </summary>
    ''' <value>The message to be displayed instead of the list of selections when the selectionbox is deactivated.</value>
    Public Property Message As String
        Get
            Return GetValue(MessageProperty)
        End Get
        Set(ByVal value As String)
            SetValue(MessageProperty, value)
        End Set
    End Property

    Private Sub SelectionBox_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' force the activate event since this is when we are truly ready to run
        If IsActivated Then
            Me.RaiseEvent(New RoutedEventArgs(ActivatedEvent))
        ElseIf (Not String.IsNullOrEmpty(Message)) Then
            ' IsActivated starts as False without passing through its setter, so the inactive
            ' message swap is applied here.
            Me.MessageArea.Opacity = 1
            Me.SelectionListBox.Opacity = 0
        End If

        ' push initial target source values into the binding sources.
        ' this is necessary since the targets can be set before
        ' the binding targets are created.
        Dim selbe As BindingExpression = Me.GetBindingExpression(SelectionsProperty)
        ' This is Nothing when Selections has no binding.
        If selbe IsNot Nothing Then
            selbe.UpdateSource()
        End If
    End Sub

    Protected Overrides Sub OnPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        If e.Property Is SelectionsProperty Then
            ' HasSelections is recomputed from the new collection before the handlers move.
            UpdateHasSelectionsProperty()
            ' Unhooking the old collection stops it from updating this box and from keeping the
            ' box alive through the delegate.
            If e.OldValue IsNot Nothing Then
                Dim old As SelectionInfoCollection = e.OldValue
                RemoveHandler old.CollectionChanged, AddressOf SelectionCountChangedHandler
            End If

            If e.NewValue IsNot Nothing Then
                Dim value As SelectionInfoCollection = e.NewValue
                AddHandler value.CollectionChanged, AddressOf SelectionCountChangedHandler
            End If
        End If

        If e.Property Is IsActivatedProperty Then
            ' OnPropertyChanged runs only on a real change, so each transition raises exactly one
            ' of the two events here.
            If [Object].Equals(True, e.NewValue) Then
                Me.RaiseEvent(New RoutedEventArgs(ActivatedEvent))
            Else
                Me.RaiseEvent(New RoutedEventArgs(DisactivatedEvent))
            End If
            SetBorderActivationStyle()
        End If

        If e.Property Is IsActivatedProperty OrElse e.Property Is MessageProperty Then
            UpdateMessageOverlay()
        End If

    End Sub

    ''' <summary>
    ''' Shows the message over the list while the box is inactive and the message is non-empty.
    ''' The named parts are Nothing until InitializeComponent has connected them.
    ''' </summary>
    Private Sub UpdateMessageOverlay()
        If Me.MessageArea Is Nothing OrElse Me.SelectionListBox Is Nothing Then
            Return
        End If
        If (Not IsActivated) AndAlso (Not [String].IsNullOrEmpty(Message)) Then
            Me.MessageArea.Opacity = 1
            Me.SelectionListBox.Opacity = 0
        Else
            Me.MessageArea.Opacity = 0
            Me.SelectionListBox.Opacity = 1
        End If
    End Sub

#Region "Border"

    Private _border As Border
    Private Sub SetBorderActivationStyle()
        ' The border lives in the ItemsControl template and is Nothing until it loads;
        ' Border1_Loaded then applies the style.
        If _border Is Nothing Then
            Return
        End If
        If IsActivated Then
            _border.Background = Me.ActiveBackgroundBrush
            ' Going from thickness 1 to 2 shrinks the inner area by one pixel on each side, so the
            ' list shifts slightly on activation.
            _border.BorderThickness = New Thickness(2)
            _border.BorderBrush = Me.ActiveBorderBrush
        Else
            _border.Background = Me.DeactiveBackgroundBrush
            _border.BorderThickness = New Thickness(1)
            _border.BorderBrush = Me.DeactiveBorderBrush
        End If
    End Sub

#End Region

    ''' <summary>
    ''' HasSelections and the context menu are kept in step. Clear Selections is attached only while
    ''' there is something to clear, and a missing collection counts as empty.
    ''' </summary>
    Private Sub UpdateHasSelectionsProperty()
        Dim hs As Boolean = False
        If Selections Is Nothing OrElse Selections.Count = 0 Then
            SelectionListBox.ContextMenu = Nothing
        Else
            ' The key must match the resource declared in the XAML.
            SelectionListBox.ContextMenu = Resources("ContextMenu")
            If (Selections.Count > 0) Then hs = True
        End If

        SetValue(HasSelectionsProperty, hs)
    End Sub

    Public Shared ReadOnly HasSelectionsProperty As System.Windows.DependencyProperty = System.Windows.DependencyProperty.Register("HasSelections",
                             GetType(System.Boolean),
                             GetType(SelectionBox),
                             New System.Windows.FrameworkPropertyMetadata(False))
    ''' <summary>
    ''' This is read-only to callers and is set only by UpdateHasSelectionsProperty.
    ''' </summary>
    Public ReadOnly Property HasSelections As Boolean
        Get
            Return GetValue(HasSelectionsProperty)
        End Get
    End Property

    ''' <summary>
    ''' Runs for every CollectionChanged raised by the watched collection.
    ''' </summary>
    Private Sub SelectionCountChangedHandler(sender As Object, e As NotifyCollectionChangedEventArgs)
        UpdateHasSelectionsProperty()
    End Sub

    Private Sub SelectionListBox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ' force the activate event since this is when we are truly ready to run
        Me.RaiseEvent(New RoutedEventArgs(ActivatedEvent))
    End Sub

    Private Sub ClearSelections_Click(sender As Object, e As RoutedEventArgs)
        ' Does nothing when no collection is set.
        If Selections IsNot Nothing Then
            Selections.Clear()
        End If
    End Sub

#End Region

End Class

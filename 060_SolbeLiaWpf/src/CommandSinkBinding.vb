' Connects the CommandSinkBinding entries in an element's CommandBindings to a CommandSink set
' through the attached CommandSink property. Setting the property calls OnCommandSinkChanged,
' which builds a helper that copies the sink into each CommandSinkBinding on that element. It does
' this at once if the element is loaded, or else when its Loaded event fires. Each binding then
' forwards CanExecute and Executed to its sink and marks the event handled only when the sink knew
' the command, so unknown commands keep routing up the tree.
Imports System.Windows
Imports System.Windows.Input

Public Class CommandSinkBinding
    Inherits CommandBinding

#Region "Member Variables"

    Private _commandSink As ICommandSink
    ''' <summary>
    ''' The attached value lives on the element, while each binding holds the sink in a plain field;
    ''' the change callback is what copies one into the other.
    ''' </summary>
    Public Shared ReadOnly CommandSinkProperty As DependencyProperty = DependencyProperty.RegisterAttached("CommandSink", GetType(ICommandSink), GetType(CommandSinkBinding), New PropertyMetadata(Nothing, AddressOf OnCommandSinkChanged))

#End Region

#Region "Constructor & Destructor"

    Public Sub New()
    End Sub

#End Region

#Region "Public Properties"

    Friend Property CommandSink() As ICommandSink
        Get
            Return Me._commandSink
        End Get
        Set(value As ICommandSink)
            Me._commandSink = value
        End Set
    End Property

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' With no sink, or when the sink does not know the command, Handled stays False and CanExecute
    ''' keeps its default, so an outer binding can answer.
    ''' </summary>
    Private Sub CommandSinkBinding_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs) Handles MyBase.CanExecute
        Dim canExecuteHandled As Boolean = False

        If Not Me.CommandSink Is Nothing Then
            e.CanExecute = Me.CommandSink.CanExecuteCommand(e.Command, e.Parameter, canExecuteHandled)
        End If

        e.Handled = canExecuteHandled
    End Sub

    Private Sub CommandSinkBinding_Executed(sender As Object, e As ExecutedRoutedEventArgs) Handles MyBase.Executed
        Dim executedHandled As Boolean = False

        If Not Me.CommandSink Is Nothing Then
            Me.CommandSink.ExecuteCommand(e.Command, e.Parameter, executedHandled)
        End If

        e.Handled = executedHandled
    End Sub

    Public Shared Function GetCommandSink(obj As DependencyObject) As ICommandSink
        Return obj.GetValue(CommandSinkProperty)

    End Function

    Public Shared Sub SetCommandSink(obj As DependencyObject, value As ICommandSink)
        obj.SetValue(CommandSinkProperty, value)

    End Sub

    ''' <summary>
    ''' Each change creates a new helper. A helper that waits for Loaded stays alive through its
    ''' event subscription until the element loads.
    ''' </summary>
    Private Shared Sub OnCommandSinkChanged(sender As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim helper As CommandSinkHelper
        Dim newSink As CommandSink = CType(e.NewValue, CommandSink)

        helper = New CommandSinkHelper(sender, newSink)
        helper.DoHelp()

    End Sub

#End Region

    ''' <summary>
    ''' Captures the element as a FrameworkElement or a FrameworkContentElement, the two types that
    ''' expose CommandBindings and a Loaded event. WithEvents subscribes to Loaded as soon as the
    ''' constructor assigns a field.
    ''' </summary>
    Private Class CommandSinkHelper

#Region "Member Variables"

        Private WithEvents _fce As FrameworkContentElement
        Private WithEvents _fe As FrameworkElement
        Private _commandSink As CommandSink

#End Region

#Region "Constructor & Destructor"

        Public Sub New(value As DependencyObject, sink As CommandSink)
            _fe = TryCast(value, FrameworkElement)
            _fce = TryCast(value, FrameworkContentElement)
            _commandSink = sink
        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' An element of neither kind is ignored, and an unloaded one is handled later by the
        ''' Loaded handlers.
        ''' </summary>
        Public Sub DoHelp()
            If Me.IsValid Then
                If Me.IsLoaded Then
                    ProcessCommandSinkChanged()
                End If
            End If
        End Sub

#End Region

#Region "Public Properties"

        Public ReadOnly Property Value() As DependencyObject
            Get
                If Not Me._fe Is Nothing Then
                    Return Me._fe
                End If
                Return Me._fce
            End Get
        End Property

        Public ReadOnly Property CommandSink() As CommandSink
            Get
                Return Me._commandSink
            End Get
        End Property

        Public ReadOnly Property IsValid() As Boolean
            Get
                Return If((TypeOf Me.Value Is FrameworkElement Or TypeOf Me.Value Is FrameworkContentElement), True, False)
            End Get
        End Property

        ''' <summary>
        ''' Relies on IsValid having been checked first, since it reads _fce whenever _fe is null.
        ''' </summary>
        Public ReadOnly Property IsLoaded() As Boolean
            Get
                If Not Me._fe Is Nothing Then
                    Return Me._fe.IsLoaded
                End If
                Return Me._fce.IsLoaded
            End Get
        End Property

        Public ReadOnly Property CommandBindings() As CommandBindingCollection
            Get
                If Not Me._fe Is Nothing Then
                    Return Me._fe.CommandBindings
                End If
                Return Me._fce.CommandBindings
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Clearing the WithEvents field detaches the Loaded handler, so the sink is applied once
        ''' and the helper lets go of the element and the sink.
        ''' </summary>
        Private Sub _fe_Loaded(sender As Object, e As RoutedEventArgs) Handles _fe.Loaded
            ProcessCommandSinkChanged()

            Me._fe = Nothing
            Me._commandSink = Nothing
        End Sub

        Private Sub _fce_Loaded(sender As Object, e As RoutedEventArgs) Handles _fce.Loaded
            ProcessCommandSinkChanged()

            Me._fce = Nothing
            Me._commandSink = Nothing

        End Sub

        Public Sub ProcessCommandSinkChanged()
            If Not Me.CommandBindings Is Nothing Then
                For Each binding As CommandBinding In Me.CommandBindings
                    ' The exact type comparison means subclasses of CommandSinkBinding do not get
                    ' the sink.
                    If binding.[GetType]().Equals(GetType(CommandSinkBinding)) Then
                        DirectCast(binding, CommandSinkBinding).CommandSink = Me._commandSink
                    End If
                Next
            End If
        End Sub

    End Class

End Class

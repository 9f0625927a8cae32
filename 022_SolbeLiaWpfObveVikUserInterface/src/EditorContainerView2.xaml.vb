' Hosts the editor container view. Its presenter is stored as the DataContext so that XAML
' bindings resolve against it. It also exposes an IsNarrow flag that follows the control's
' rendered width and turns true below 250 device-independent units. Setting ForceNarrow pins
' IsNarrow to true.
Imports SolbeLia.Interfaces.Application

Imports System.Windows


<RepresentsAttribute(GetType(SolbeLia.ObveVik.EditorContainerPresenter))>
<ThemeAttribute("Light")>
<ThemeAttribute("Dark")>
Partial Public Class EditorContainerView2
    Implements IView

    ''' <summary>
    ''' Only code inside the class sets this, from OnForceNarrowChanged and OnPropertyChanged,
    ''' because the public wrapper has no setter.
    ''' </summary>
    Public Shared ReadOnly IsNarrowProperty As DependencyProperty =
        DependencyProperty.Register(
            NameOf(IsNarrow),
            GetType(Boolean),
            GetType(EditorContainerView2),
            New PropertyMetadata(False))

    ''' <summary>
    ''' The change callback pushes IsNarrow to true whenever this property becomes true.
    ''' </summary>
    Public Shared ReadOnly ForceNarrowProperty As DependencyProperty =
        DependencyProperty.Register(
            NameOf(ForceNarrow),
            GetType(Boolean),
            GetType(EditorContainerView2),
            New PropertyMetadata(
                False,
                AddressOf OnForceNarrowChanged))


    Sub New()
        InitializeComponent()
    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter

        Get
            Return DataContext
        End Get

        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

    Public ReadOnly Property IsNarrow As Boolean
        Get
            Return CBool(GetValue(IsNarrowProperty))
        End Get
    End Property

    Public Property ForceNarrow As Boolean
        Get
            Return CBool(GetValue(ForceNarrowProperty))
        End Get
        Set(value As Boolean)
            SetValue(ForceNarrowProperty, value)
        End Set
    End Property

    Private Shared Sub OnForceNarrowChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim view = CType(d, EditorContainerView2)

        ' Only the switch to True acts here. Turning ForceNarrow off leaves IsNarrow as it is
        ' until the next ActualWidth change recomputes it.
        If CBool(e.NewValue) Then
            view.SetValue(IsNarrowProperty, True)
        End If
    End Sub

    Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)

        ' Width tracking is skipped while ForceNarrow holds, so a resize cannot clear the forced
        ' narrow state.
        If e.Property Is ActualWidthProperty AndAlso
            Not ForceNarrow Then

            ' For example, an ActualWidth of 249.5 gives IsNarrow True, and 250 gives False.
            If CDbl(e.NewValue) < 250 Then
                SetValue(IsNarrowProperty, True)
            Else
                SetValue(IsNarrowProperty, False)
            End If
        End If
    End Sub
End Class

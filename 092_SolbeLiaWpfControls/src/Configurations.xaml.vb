' Keeps two radio buttons and a list box in step with one Behavior dependency property. Each
' change of Behavior runs a four-way switch in OnPropertyChanged that sets which controls are
' enabled, which button is checked and whether the list shows; the list is visible only in
' ConfigurationOnly. Checking a radio button sets Behavior, so user clicks and code both go
' through the same switch. The other dependency properties only store values. ConfigurationItems
' is registered as "Configurations", which is the name that bindings must use.
Imports System.Windows.Controls.Primitives
Imports SolbeLia.Interfaces

Partial Public Class Configurations
    ''' <summary>
    ''' OnPropertyChanged runs only when the value changes, so the ModelOrConfiguration default does
    ''' not itself run the switch. The controls keep their markup state until Behavior is set to
    ''' another value.
    ''' </summary>
    Public Shared ReadOnly BehaviorProperty As DependencyProperty = DependencyProperty.Register("Behavior", GetType(ConfigurationBehavior), GetType(Configurations), New FrameworkPropertyMetadata(ConfigurationBehavior.ModelOrConfiguration))
    Public Shared ReadOnly ConfigurationsProperty As DependencyProperty = DependencyProperty.Register("Configurations", GetType(Object), GetType(Configurations), New FrameworkPropertyMetadata(Nothing))

    Public Property Behavior() As ConfigurationBehavior
        Get
            Return Me.GetValue(BehaviorProperty)
        End Get
        Set(ByVal Value As ConfigurationBehavior)
            Me.SetValue(BehaviorProperty, Value)
        End Set
    End Property
    Public Property ConfigurationItems() As Object
        Get
            Return Me.GetValue(ConfigurationsProperty)
        End Get
        Set(ByVal Value As Object)
            Me.SetValue(ConfigurationsProperty, Value)
        End Set
    End Property
    ''' <summary>
    ''' Only BehaviorProperty is handled. The base call comes after the switch, so every property
    ''' still reaches the base class.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        If e.Property Is BehaviorProperty Then
            Select Case Me.Behavior
                Case ConfigurationBehavior.None
                    Me.ConfigurationRadioButton.IsEnabled = False
                    Me.ModelRadioButton.IsEnabled = False
                    Me.ConfigurationRadioButton.IsChecked = False
                    Me.ModelRadioButton.IsChecked = False
                    Me.ConfigurationListBox.IsEnabled = False
                    Me.SetListBoxVisibility(Visibility.Collapsed)
                Case ConfigurationBehavior.ModelOrConfiguration
                    Me.ConfigurationRadioButton.IsEnabled = True
                    Me.ModelRadioButton.IsEnabled = True
                    ' IsChecked is a nullable Boolean, so Nothing puts both buttons in the
                    ' indeterminate state. Neither mode is chosen, and the list stays collapsed
                    ' until one is.
                    Me.ConfigurationRadioButton.IsChecked = Nothing
                    Me.ModelRadioButton.IsChecked = Nothing
                    Me.ConfigurationListBox.IsEnabled = True
                    Me.SetListBoxVisibility(Visibility.Collapsed)
                Case ConfigurationBehavior.ModelOnly
                    Me.ConfigurationRadioButton.IsEnabled = True
                    Me.ModelRadioButton.IsEnabled = True
                    ' If checking the button raises ModelRadioButton_Checked, that handler sets
                    ' Behavior to ModelOnly again. The value is unchanged, so no new change notice
                    ' comes and the switch does not recurse.
                    Me.ModelRadioButton.IsChecked = True
                    Me.ConfigurationRadioButton.IsChecked = False
                    Me.ConfigurationListBox.IsEnabled = False
                    Me.SetListBoxVisibility(Visibility.Collapsed)
                Case ConfigurationBehavior.ConfigurationOnly
                    Me.ConfigurationRadioButton.IsEnabled = True
                    Me.ModelRadioButton.IsEnabled = True
                    Me.ConfigurationRadioButton.IsChecked = True
                    Me.ModelRadioButton.IsChecked = False
                    Me.ConfigurationListBox.IsEnabled = True
                    Me.SetListBoxVisibility(Visibility.Visible)
            End Select
        End If
        MyBase.OnPropertyChanged(e)
    End Sub
    Private Sub SetListBoxVisibility(ByVal visibility As Windows.Visibility)
        Me.ConfigurationListBox.Visibility = visibility

    End Sub
    Private Sub ModelRadioButton_Checked(sender As Object, e As System.Windows.RoutedEventArgs)
        Me.Behavior = ConfigurationBehavior.ModelOnly
    End Sub
    Private Sub ConfigurationRadioButton_Checked(sender As Object, e As System.Windows.RoutedEventArgs)
        Me.Behavior = ConfigurationBehavior.ConfigurationOnly
    End Sub


    ''' <summary>
    ''' This class adds no change handling for this property or for ErrorDescription, whose defaults
    ''' are False and an empty string.
    ''' </summary>
    Public Shared ReadOnly IsInvalidInThisContextProperty As DependencyProperty = DependencyProperty.Register("IsInvalidInThisContext", GetType(Boolean), GetType(Configurations), New FrameworkPropertyMetadata(False))
    Public Property IsInvalidInThisContext() As Boolean
        Get
            Return CBool(Me.GetValue(IsInvalidInThisContextProperty))
        End Get
        Set(ByVal value As Boolean)
            Me.SetValue(IsInvalidInThisContextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ErrorDescriptionProperty As DependencyProperty = DependencyProperty.Register("ErrorDescription", GetType(String), GetType(Configurations), New FrameworkPropertyMetadata(String.Empty))
    Public Property ErrorDescription() As String
        Get
            Return CStr(Me.GetValue(ErrorDescriptionProperty))
        End Get
        Set(ByVal value As String)
            Me.SetValue(ErrorDescriptionProperty, value)
        End Set
    End Property
End Class

''' <summary>
''' A counter that starts at 10000 and adds one per GetNextNumber call, and a control that owns one
''' counter and writes it into its string Value on each button click. The first click after
''' construction sets Value to "10001", the next to "10002". The control's other dependency
''' properties only hold values for bindings. The button handler is the only code here that changes
''' Value.
''' </summary>
Public Class DummyGenerator
    Inherits DependencyObject
    ''' <summary>
    ''' Number is a dependency property, so bindings to it see each increment made by GetNextNumber.
    ''' </summary>
    Public Shared ReadOnly NumberProperty As DependencyProperty = DependencyProperty.Register("Number", GetType(Integer), GetType(DummyGenerator), New FrameworkPropertyMetadata(Nothing))
    Public Property Number As Integer
        Get
            Return CInt(GetValue(NumberProperty))
        End Get
        Set(ByVal value As Integer)
            SetValue(NumberProperty, value)
        End Set
    End Property
    Public Sub New()
        ' Starting at 10000 means the first GetNextNumber call yields 10001.
        Me.Number = 10000
    End Sub
    ''' <summary>
    ''' Integer arithmetic is checked in Visual Basic by default, so a call at Integer.MaxValue
    ''' raises OverflowException instead of wrapping.
    ''' </summary>
    Public Sub GetNextNumber()
        Me.Number = Me.Number + 1
    End Sub
End Class
Partial Public Class DummyNumberGenerator
    ''' <summary>
    ''' Each control creates its own counter, so two controls count independently and each starts at
    ''' 10000. The count is not shared or persisted.
    ''' </summary>
    Private _generator As New DummyGenerator

    Public Shared ReadOnly ParameterPathProperty As DependencyProperty = DependencyProperty.Register("ParameterPath", GetType(String), GetType(DummyNumberGenerator), New FrameworkPropertyMetadata(String.Empty))
    ''' <summary>
    ''' Typed Object, unlike the other string properties, so any default value can be stored.
    ''' </summary>
    Public Shared ReadOnly ParameterDefaultValueProperty As DependencyProperty = DependencyProperty.Register("ParameterDefaultValue", GetType(Object), GetType(DummyNumberGenerator), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly TooltipProperty As DependencyProperty = DependencyProperty.Register("Tooltip", GetType(String), GetType(DummyNumberGenerator), New FrameworkPropertyMetadata(""))
    Public Shared ReadOnly ConfigurationSpecificProperty As DependencyProperty = DependencyProperty.Register("ConfigurationSpecific", GetType(String), GetType(DummyNumberGenerator), New FrameworkPropertyMetadata(String.Empty))
    Public Shared ReadOnly ConfigurationNameProperty As DependencyProperty = DependencyProperty.Register("ConfigurationName", GetType(String), GetType(DummyNumberGenerator), New FrameworkPropertyMetadata(String.Empty))
    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(String), GetType(DummyNumberGenerator), New FrameworkPropertyMetadata(String.Empty))
    Public Shared ReadOnly HeaderProperty As DependencyProperty = DependencyProperty.Register("Header", GetType(String), GetType(DummyNumberGenerator), New FrameworkPropertyMetadata(String.Empty))

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Property ParameterPath As String
            Get
                Return CStr(Me.GetValue(ParameterPathProperty))
            End Get
            Set(ByVal value As String)
                Me.SetValue(ParameterPathProperty, value)
            End Set
    End Property

    Public Property ParameterDefaultValue As Object
            Get
                Return Me.GetValue(ParameterDefaultValueProperty)
            End Get
            Set(ByVal Value As Object)
                Me.SetValue(ParameterDefaultValueProperty, Value)
            End Set

    End Property
    Public Property Tooltip As String
            Get
                ' This getter and those of ConfigurationSpecific, ConfigurationName, Value and
                ' Header return GetValue without CStr and rely on implicit conversion to String.
                Return Me.GetValue(TooltipProperty)
            End Get
            Set(ByVal value As String)
                Me.SetValue(TooltipProperty, value)
            End Set
    End Property

    Public Property ConfigurationSpecific As String
            Get
                Return Me.GetValue(ConfigurationSpecificProperty)
            End Get
            Set(ByVal value As String)
                Me.SetValue(ConfigurationSpecificProperty, value)
            End Set
    End Property
    Public Property ConfigurationName As String
            Get
                Return Me.GetValue(ConfigurationNameProperty)
            End Get
            Set(ByVal value As String)
                Me.SetValue(ConfigurationNameProperty, value)
            End Set
    End Property
    Public Property Value As String
            Get
                Return Me.GetValue(ValueProperty)
            End Get
            Set(ByVal value As String)
                Me.SetValue(ValueProperty, value)
            End Set
    End Property
    Public Property Header As String
            Get
                Return Me.GetValue(HeaderProperty)
            End Get
            Set(ByVal value As String)
                Me.SetValue(HeaderProperty, value)
            End Set
    End Property

    ''' <summary>
    ''' Value is a String, so the Integer is converted to its text; for example, 10001 becomes
    ''' "10001". The counter keeps the numeric state.
    ''' </summary>
    Private Sub Button_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        _generator.GetNextNumber()
        Me.Value = _generator.Number
    End Sub
End Class

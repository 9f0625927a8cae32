' XAML markup extension that binds a DataGridColumn property two-way to the entry of the same name
' in My.Settings, so changes to that property are stored as a setting. It finds the target through
' IProvideValueTarget and returns UnsetValue unless the target is a column with a SortMemberPath,
' leaving the property at its default.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports System.Windows.Markup

Public Class SettingExtension : Inherits MarkupExtension
    Public Sub New()
    End Sub

    Public Sub New(name As String)
        _name = name
    End Sub

    ''' <summary>
    ''' ConstructorArgument lets XAML serializers map Name back to the one-argument constructor.
    ''' </summary>
    <ConstructorArgument("name")> _
    Public Property Name As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
        End Set
    End Property
    Private _name As String

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object

        Dim target = CType(serviceProvider.GetService(GetType(IProvideValueTarget)), IProvideValueTarget)

        Dim column = TryCast(target.TargetObject, DataGridColumn)

        Dim [property] = DirectCast(target.TargetProperty, DependencyProperty)


        ' UnsetValue tells WPF to apply nothing, so the property keeps its default.
        If column Is Nothing Then
            Return DependencyProperty.UnsetValue
        End If

        ' Columns without a SortMemberPath are skipped as well.
        If String.IsNullOrEmpty(column.SortMemberPath) Then
            Return DependencyProperty.UnsetValue
        End If

        If [property] Is Nothing Then
            Return DependencyProperty.UnsetValue
        End If

        Dim _binding = New Binding(_name)
        _binding.Source = My.Settings
        _binding.Mode = BindingMode.TwoWay
        ' PropertyChanged writes each change to My.Settings at once rather than on focus loss.
        _binding.UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged
        _binding.Converter = New SettingConverter(_name)

        ' Returns the binding's result for this target, not the Binding object itself.
        Return _binding.ProvideValue(serviceProvider)


    End Function
End Class

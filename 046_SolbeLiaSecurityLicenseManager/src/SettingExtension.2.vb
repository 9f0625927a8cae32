Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Markup

''' <summary>
''' Markup extension that two-way binds a DataGridColumn property to a My.Settings entry named by
''' Name.
''' </summary>
Public Class SettingExtension
    Inherits MarkupExtension

#Region "Construction"

    Public Sub New()
    End Sub

    Public Sub New(name As String)
        _name = name
    End Sub

#End Region

#Region "Properties"

    Private _name As String
    ''' <summary>
    ''' Specifies the name of the setting in the My.Settings collection.
    ''' This is a constructor argument.
    ''' </summary>
    <ConstructorArgument("name")>
    Public Property Name As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
        End Set
    End Property

#End Region

#Region "MarkupExtension Overrides"

    ''' <summary>
    ''' Returns UnsetValue unless the target is a DataGridColumn with a non-empty SortMemberPath and
    ''' the target property is a dependency property.
    ''' </summary>
    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        'we let the technology resolve the properties which may contain
        ' the extension
        Dim targetProvider As IProvideValueTarget =
            CType(serviceProvider.GetService(GetType(IProvideValueTarget)), IProvideValueTarget)

        'we get the target object - the one that has the extension
        '(remember, they can be nested, and then each gets its parent)
        Dim targetObject As DataGridColumn = TryCast(targetProvider.TargetObject, DataGridColumn)

        'we get the target property - the one that has our target object
        '(sometimes this is the dependency property in which the
        ' extension is set, if the extension is directly assigned to the prop)

        Dim targetProperty As DependencyProperty = CType(targetProvider.TargetProperty, DependencyProperty)

        'now perform some sanity checks
        If targetObject Is Nothing Then
            Return DependencyProperty.UnsetValue
        End If

        If String.IsNullOrEmpty(targetObject.SortMemberPath) Then
            Return DependencyProperty.UnsetValue
        End If

        If targetProperty Is Nothing Then
            Return DependencyProperty.UnsetValue
        End If

        ' Name is the binding path, so it must match a property of My.Settings exactly.
        Dim b As New Binding(_name)
        b.Source = My.Settings
        b.Mode = BindingMode.TwoWay
        'this setting is important, since the updates need to be
        'pushed on typing
        b.UpdateSourceTrigger = System.Windows.Data.UpdateSourceTrigger.PropertyChanged
        ' Without PropertyChanged, a TextBox would write to the setting only on losing focus.
        b.Converter = New SettingConverter(_name)

        ' Lets the binding attach to the target itself rather than returning the Binding object.
        Return b.ProvideValue(serviceProvider)
    End Function

#End Region

End Class

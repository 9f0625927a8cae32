' Edits the Type, Value and TargetParameterRef attributes of a ParameterLinkItem XML element. The
' constructor binds SelectedItem to the SelectedItem of this control's own DataContext. Each
' change of that item rebinds the three string properties two-way to the element's attributes, or
' clears them when the item is not a ParameterLinkItem. Changes to Type decide which panels are
' shown, and a change in the type combo box clears the data that belongs to the other type.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Imports SolbeLia.Library.Settings

Partial Public Class ParameterLinkItemPropertiesControl

	Inherits UserControl

	''' <summary>
	''' Filled only by the constructor's binding and read through the read-only SelectedItem
	''' property.
	''' </summary>
	Public Shared ReadOnly SelectedItemProperty As DependencyProperty = DependencyProperty.Register("SelectedItem", GetType(Xml.Linq.XElement), GetType(ParameterLinkItemPropertiesControl), New FrameworkPropertyMetadata(Nothing))
	Public Shared ReadOnly TypeProperty As DependencyProperty = DependencyProperty.Register("Type", GetType(String), GetType(ParameterLinkItemPropertiesControl), New FrameworkPropertyMetadata(Nothing))
	Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(String), GetType(ParameterLinkItemPropertiesControl), New FrameworkPropertyMetadata(Nothing))
	Public Shared ReadOnly TargetParameterRefProperty As DependencyProperty = DependencyProperty.Register("TargetParameterRef", GetType(String), GetType(ParameterLinkItemPropertiesControl), New FrameworkPropertyMetadata(Nothing))
	Public Sub New()
		InitializeComponent()
		'Bind the control with the data-objects
		Dim searchBinding As New Binding("DataContext.SelectedItem")
		' The source is the control itself, so the path is resolved against its current
		' DataContext and follows changes to it.
		searchBinding.Source = Me
		SetBinding(SelectedItemProperty, searchBinding)
	End Sub

	Public ReadOnly Property SelectedItem As Xml.Linq.XElement
		Get
			Return DirectCast(GetValue(SelectedItemProperty), Xml.Linq.XElement)
		End Get
	End Property

	Public Property Type As String
		Get
			Return CStr(GetValue(TypeProperty))
		End Get
		Set(ByVal value As String)
			SetValue(TypeProperty, value)
		End Set
	End Property
	Public Property Value As String
		Get
			Return CStr(GetValue(ValueProperty))
		End Get
		Set(ByVal value As String)
			SetValue(ValueProperty, value)
		End Set
	End Property
	Public Property TargetParameterRef As String
		Get
			Return CStr(GetValue(TargetParameterRefProperty))
		End Get
		Set(ByVal value As String)
			SetValue(TargetParameterRefProperty, value)
		End Set
	End Property

	Protected Overrides Sub OnPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)
		MyBase.OnPropertyChanged(e)
		If e.Property Is SelectedItemProperty Then
			' Only elements whose local name is ParameterLinkItem are bound; Nothing or any other
			' element goes to the Else branch.
			If e.NewValue IsNot Nothing AndAlso DirectCast(e.NewValue, Xml.Linq.XElement).Name.LocalName = "ParameterLinkItem" Then
				'Bind the attributes of the selected section with the attributes of the objects
				Dim typeBinding As New Binding("Attribute[Type].Value")
				typeBinding.Source = e.NewValue
				typeBinding.Mode = BindingMode.TwoWay
				SetBinding(TypeProperty, typeBinding)
				'Bind the attributes of the selected section with the attributes of the objects
				Dim valueBinding As New Binding("Attribute[Value].Value")
				valueBinding.Source = e.NewValue
				valueBinding.Mode = BindingMode.TwoWay
				SetBinding(ValueProperty, valueBinding)
				'Bind the attributes of the selected section with the attributes of the objects
				Dim targetParameterRefBinding As New Binding("Attribute[TargetParameterRef].Value")
				targetParameterRefBinding.Source = e.NewValue
				targetParameterRefBinding.Mode = BindingMode.TwoWay
				SetBinding(TargetParameterRefProperty, targetParameterRefBinding)
			Else
				'Disconnect the bindings
				BindingOperations.ClearBinding(Me, TypeProperty)
				BindingOperations.ClearBinding(Me, ValueProperty)
				BindingOperations.ClearBinding(Me, TargetParameterRefProperty)
			End If
		End If
		If e.Property Is TypeProperty Then
			' Any other Type, including Nothing, leaves the panel visibility as it was.
			Select Case CStr(e.NewValue)
				Case "Selection"
					NameDockPanel.Visibility = Windows.Visibility.Visible
					DescriptionDockPanel.Visibility = Windows.Visibility.Visible
					DataTargetControl.Visibility = Windows.Visibility.Visible
					ValueGrid.Visibility = Windows.Visibility.Collapsed
				Case "Text"
					NameDockPanel.Visibility = Windows.Visibility.Collapsed
					DescriptionDockPanel.Visibility = Windows.Visibility.Collapsed
					DataTargetControl.Visibility = Windows.Visibility.Collapsed
					ValueGrid.Visibility = Windows.Visibility.Visible
			End Select
		End If
	End Sub

	Private Sub TypeComboBox_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
		' Uses the current Type value: Selection empties Value and Text clears the data target, so
		' the element does not keep data for both types.
		Select Case Type
			Case "Selection"
				Value = String.Empty
			Case "Text"
				DataTargetControl.Clear()
		End Select
	End Sub

End Class

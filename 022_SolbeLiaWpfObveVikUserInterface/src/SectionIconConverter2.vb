' Mirrors SectionIconConverter for the ModeIcons2 resource folder, where each PNG name carries a
' fixed Light suffix. SectionIconConverterExtension2 hands XAML the one shared
' SectionIconConverter2 instance, and Convert builds a BitmapImage from a pack URI in this
' assembly.
Imports System.Globalization
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Markup
Imports System.Windows.Media.Imaging
Public Class SectionIconConverterExtension2
	Inherits MarkupExtension

	Public Sub New()
		MyBase.New()
	End Sub

	Public Overrides Function ProvideValue(ByVal serviceProvider As IServiceProvider) As Object
		Return SectionIconConverter2.Instance
	End Function

End Class

Public Class SectionIconConverter2
	Implements IValueConverter

#Region " Properties "

	Private Shared _instance As New SectionIconConverter2

	Public Shared ReadOnly Property Instance() As SectionIconConverter2
		Get
			Return _instance
		End Get
	End Property

#End Region


#Region " Methods "


#Region " IValueConverter Implement "


	Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
		Dim section As Global.SolbeLia.ObveVik.ModeSection = TryCast(value, Global.SolbeLia.ObveVik.ModeSection)
		If section Is Nothing Then
			' Unlike the Nothing returned by SectionIconConverter, DependencyProperty.UnsetValue
			' tells the binding that no value was produced, so its FallbackValue or the property
			' default applies.
			Return DependencyProperty.UnsetValue
		End If
		Dim filePath As String
		Dim assemblyName As String = Me.GetType().Assembly.GetName.Name
		If (section.Icon = 0) Then
			' The third placeholder is always "Light", so Icon 0 with ModeName Table gives
			' Resources/ModeIcons2/Table.32x32.Light.png. A nonzero Icon puts the text of Icon in
			' place of Table.
			filePath = String.Format("pack://application:,,,/{0};component/Resources/ModeIcons2/{1}.32x32.{2}.png", assemblyName, section.ModeName, "Light")
		Else
			filePath = String.Format("pack://application:,,,/{0};component/Resources/ModeIcons2/{1}.32x32.{2}.png", assemblyName, section.Icon, "Light")
		End If
		Dim thumb As New BitmapImage
		thumb.BeginInit()
		thumb.UriSource = New Uri(filePath)
		thumb.EndInit()
		Return thumb
	End Function

	Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
		Return Binding.DoNothing
	End Function


#End Region

#End Region


End Class

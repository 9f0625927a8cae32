' Turns a ModeSection into a DrawingImage parsed from a XAML resource in the Resources/ModeIcons2
' folder of this assembly, exposed to XAML as one shared instance through
' XamlIconConverterExtension. Convert picks a resource name, GetModeIcon formats it into a pack
' URI, and the stream is parsed with XamlReader. If the lookup fails or returns Nothing, it is
' retried once with the TableMode icon. If that retry throws, the converter returns Nothing.
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Windows.Markup
Imports System.Windows.Resources

Public Class XamlIconConverterExtension
	Inherits MarkupExtension

	Public Sub New()
		MyBase.New()
	End Sub

	Public Overrides Function ProvideValue(ByVal serviceProvider As IServiceProvider) As Object
		Return XamlIconConverter.Instance
	End Function

End Class

Public Class XamlIconConverter
	Implements IValueConverter

#Region " Properties "

	Private Shared _instance As New XamlIconConverter

	Public Shared ReadOnly Property Instance() As XamlIconConverter
		Get
			Return _instance
		End Get
	End Property


#End Region

#Region " Methods "


#Region " IValueConverter Implement "


	Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
		Dim section As Global.SolbeLia.ObveVik.ModeSection = TryCast(value, Global.SolbeLia.ObveVik.ModeSection)

		Dim modeIconResource As String
		Dim modeIconImageName As String
		' MyBase.GetType() returns the runtime type just as Me.GetType() would, so this is the
		' converter's own assembly.
		Dim assemblyName As String = MyBase.GetType().Assembly.GetName().Name
		Dim defaultFileName = "TableMode"
		' Without a section the name is TableMode. Icon 0 uses ModeName. Any other Icon uses
		' Enum.GetName on ModeIcon, which gives Nothing for a value with no matching member.
		If section Is Nothing Then
			modeIconResource = Me.GetModeIcon(assemblyName, defaultFileName)
		ElseIf section.Icon = 0 Then
			modeIconImageName = section.ModeName
			modeIconResource = Me.GetModeIcon(assemblyName, modeIconImageName)
		Else
			modeIconImageName = [Enum].GetName(GetType(Global.SolbeLia.ObveVik.ModeIcon), section.Icon)
			modeIconResource = Me.GetModeIcon(assemblyName, modeIconImageName)
		End If

		Dim resource As StreamResourceInfo
		' A lookup that throws is treated like one that returns Nothing, so both lead to the
		' TableMode retry below.
		Try
			resource = System.Windows.Application.GetResourceStream(New Uri(modeIconResource))
		Catch ex As Exception
			resource = Nothing
		End Try

		If resource Is Nothing Then
			Try
				' The retry always asks for TableMode, and if this lookup throws, Nothing is
				' returned instead of the exception propagating.
				modeIconResource = Me.GetModeIcon(assemblyName, defaultFileName)
				resource = System.Windows.Application.GetResourceStream(New Uri(modeIconResource))
			Catch ex As Exception
				Return Nothing
			End Try
		End If

		' The Using block disposes the resource stream after XamlReader.Load has parsed it. The
		' file's root element must be a DrawingImage, or the CType throws.
		Using modeIconFile As Stream = resource.Stream
			Dim modeDrawing = CType(XamlReader.Load(modeIconFile), DrawingImage)
			Return If(modeDrawing Is Nothing, Nothing, modeDrawing)
		End Using

	End Function

	''' <summary>
	''' Builds the pack URI for a .xaml icon: fileName TableMode gives
	''' component/Resources/ModeIcons2/TableMode.xaml in this assembly.
	''' </summary>
	Private Function GetModeIcon(ByRef assemblyName As String, ByRef fileName As String) As String
		Return String.Format("pack://application:,,,/{0};component/Resources/ModeIcons2/{1}.xaml", assemblyName, fileName)
	End Function

	Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
		Return Binding.DoNothing
	End Function


#End Region

#End Region


End Class

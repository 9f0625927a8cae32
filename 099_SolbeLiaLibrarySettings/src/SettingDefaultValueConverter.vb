' WPF binding converter that shows a Setting's value, or the ConverterParameter when that value is
' empty.
Imports System.Windows.Data
Imports System.Globalization
<ValueConversion(GetType(String), GetType(String))>
Public Class SettingDefaultValueConverter
	Implements IValueConverter
	
	Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
		Dim currentSetting As Setting = CType(value, Setting)
		' The fallback is written into the Setting itself, so the default stays as its stored
		' value afterwards.
		If currentSetting.Value.Equals(String.Empty) Then currentSetting.Value = CStr(parameter)
		Return currentSetting.Value
	End Function
	
	Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
		' Binding.DoNothing leaves the source unchanged, so edits in the target never reach the
		' Setting.
		Return Binding.DoNothing
	End Function
End Class

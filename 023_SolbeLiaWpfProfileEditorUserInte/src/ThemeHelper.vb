' Switches the application between a light and a dark color dictionary stored in this assembly.
' The choice follows the Theme setting found through a view's presenter, and the chosen name is
' then recorded on the view.
Imports SolbeLia.Interfaces.Application
Imports System.Windows

Public Class ThemeHelper
	''' <summary>
	''' Built once in the shared constructor and reused, so Contains and Remove find the same
	''' instance that an earlier call merged.
	''' </summary>
	Private Shared _lightTheme As ResourceDictionary
	Private Shared _darkTheme As ResourceDictionary

	Shared Sub New()
		Dim assemblyName As String = GetType(ThemeHelper).Assembly.GetName().Name
		' {0} is the assembly name and {1} is Light or Dark, giving for example
		' Themes/ColorsLight.xaml inside this assembly.
		Dim df As String = "pack://application:,,,/{0};component/Themes/Colors{1}.xaml"
		Dim lightTheme = New Uri(String.Format(df, assemblyName, "Light"))
		Dim darkTheme = New Uri(String.Format(df, assemblyName, "Dark"))
		_lightTheme = New ResourceDictionary() With {
			.Source = lightTheme
		}
		_darkTheme = New ResourceDictionary() With {
			.Source = darkTheme
		}
	End Sub

	Public Shared Sub ApplyThemeTo(ByVal view As IView)
		Dim userInterfaceTheme = TryCast(view, FrameworkElement)

		If userInterfaceTheme IsNot Nothing Then
			Dim settings = view.Presenter.ServiceContainer.GetService(Of IApplicationSettings)()
			Dim selectedTheme As String = Nothing
			Dim mergedDictionaries As Collections.ObjectModel.Collection(Of ResourceDictionary) = Nothing

			' Without settings nothing changes, not even the recorded theme name.
			If settings IsNot Nothing Then
				selectedTheme = settings.Theme

				' Uses application-wide resources when running inside an Application, otherwise
				' only the view's own resources.
				If System.Windows.Application.Current IsNot Nothing Then
					mergedDictionaries = System.Windows.Application.Current.Resources.MergedDictionaries
				Else
					mergedDictionaries = userInterfaceTheme.Resources.MergedDictionaries
				End If

				If mergedDictionaries IsNot Nothing Then
					' Removing the other dictionary and adding only when absent keeps at most one
					' color set merged over repeated calls; any other name leaves the dictionaries
					' untouched.
					Select Case selectedTheme
						Case "Light"

							If mergedDictionaries.Contains(_darkTheme) Then
								mergedDictionaries.Remove(_darkTheme)
							End If

							If Not mergedDictionaries.Contains(_lightTheme) Then
								mergedDictionaries.Add(_lightTheme)
							End If
						Case "Dark"

							If mergedDictionaries.Contains(_lightTheme) Then
								mergedDictionaries.Remove(_lightTheme)
							End If

							If Not mergedDictionaries.Contains(_darkTheme) Then
								mergedDictionaries.Add(_darkTheme)
							End If
					End Select

					' Set for every theme name, including names that matched no case.
					userInterfaceTheme.SetValue(UserInterface.UserInterfaceTheme.ThemeNameProperty, selectedTheme)

				End If
			End If
		End If
	End Sub
End Class

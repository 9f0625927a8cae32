' Turns a mode key string into a new icon element for display. Four fixed keys each map to their
' own icon class, and empty or unknown keys give Nothing. A new element is created on each call,
' so every binding target receives its own instance.
Imports SolbeLia.ObveVik
Imports SolbeLia.Wpf.Icons
Imports System.Windows
Imports System.Windows.Data
Imports System.Globalization

Public Class ModeIconConverter
    Implements IValueConverter

#Region " Methods "

#Region " IValueConverter Implement"

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' TryCast gives Nothing for a non-string value, which then takes the same path as an empty
        ' key.
        Dim _icon As String = TryCast(value, String)
        If String.IsNullOrEmpty(_icon) Then
            Return Nothing
        Else
            ' Keys must match exactly, including case. "Modes.OptionsMode" yields a
            ' SettingsIcon32x32, while "modes.optionsmode" yields Nothing.
            Select Case _icon
                Case "Modes.ActivationMode"
                    Return New LicenseIcon16x16

                Case "Modes.PropertiesMode"
                    Return New PropertiesIcon32x32

                Case "Modes.OptionsMode"
                    Return New SettingsIcon32x32

                Case "Modes.ProfileWizardMode"
                    Return New Wizard

                Case Else
                    Return Nothing
            End Select

        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function

#End Region

#End Region

End Class

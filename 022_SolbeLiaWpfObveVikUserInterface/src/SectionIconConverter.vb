' Provides one shared converter, reachable from XAML through SectionIconConverterExtension, that
' turns a ModeSection into a 32x32 PNG BitmapImage. The image is loaded from the
' Resources/ModeIcons folder of this assembly. Its file name comes from the section's ModeName
' when Icon is 0, and otherwise from the text of Icon.
Imports System.Globalization
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Markup
Imports System.Windows.Media.Imaging

Public Class SectionIconConverterExtension
    Inherits MarkupExtension

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Every use of the extension returns the same shared converter instead of a new object.
    ''' </summary>
    Public Overrides Function ProvideValue(ByVal serviceProvider As System.IServiceProvider) As Object
        Return SectionIconConverter.Instance
    End Function

End Class

Public Class SectionIconConverter
    Implements IValueConverter

#Region " Properties "

    Private Shared _instance As New SectionIconConverter

    Public Shared ReadOnly Property Instance() As SectionIconConverter
        Get
            Return _instance
        End Get
    End Property

#End Region


#Region " Methods "


#Region " IValueConverter Implement "


    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim section As Global.SolbeLia.ObveVik.ModeSection = TryCast(value, Global.SolbeLia.ObveVik.ModeSection)
        If section Is Nothing Then Return Nothing
        Dim filePath As String
        ' The assembly name is read at run time, so the pack URI points into the converter's own
        ' assembly. ModeName Table with Icon 0 gives component/Resources/ModeIcons/Table.32x32.png
        ' there.
        Dim assemblyName As String = Me.GetType().Assembly.GetName.Name
        If (section.Icon = 0) Then
            filePath = String.Format("pack://application:,,,/{0};component/Resources/ModeIcons/{1}.32x32.png", assemblyName, section.ModeName)
        Else
            filePath = String.Format("pack://application:,,,/{0};component/Resources/ModeIcons/{1}.32x32.png", assemblyName, section.Icon)
        End If
        Dim thumb As New BitmapImage
        ' UriSource may only be set between BeginInit and EndInit, and EndInit starts the image
        ' from that source.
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

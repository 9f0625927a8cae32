' Supplies WPF binding converters and template selectors for this user interface: fixed offsets
' subtracted from bound numbers, text turned into visibility, shell file-type icons turned into
' bitmap sources, nesting level turned into a left margin, Boolean values mapped to configurable
' values, and conversion between Uri and text. Each converter works only on its value argument
' plus its own properties or cache. The ConvertBack of every converter other than the Boolean
' converters and UriConverter returns Binding.DoNothing, so those bindings are one-way. Both
' template selectors pick a DataTemplate by the bound item's runtime type name without its
' namespace.
Imports SolbeLia.ObveVik
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports SolbeLia.ObveVik.UserInterface
Imports System.Windows.Markup
Imports System.Windows.Controls
Imports System.ComponentModel
Imports System.Collections.Generic

Public Class BatchModeWrapPanelConverter
    Implements IValueConverter

#Region " IValueConverter Implement "

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' The bound value goes through CInt, so a non-numeric value throws and Nothing becomes 0.
        ' The result is the value less 340, with no lower clamp: 1000 gives 660 and 300 gives -40.
        Dim _val = Integer.Parse(CInt(value).ToString)
        Return _val - 340
    End Function


    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' Returning Binding.DoNothing leaves the source untouched, so this converter only supports
        ' one-way bindings.
        Return Binding.DoNothing
    End Function

#End Region

End Class

Public Class WrapPanelConverter
    Implements IValueConverter

#Region " IValueConverter Implement "

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim _val = Integer.Parse(CInt(value).ToString)
        ' Same pattern as BatchModeWrapPanelConverter with a larger offset, so 1000 gives 590.
        Return _val - 410
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function

#End Region

End Class

Public Class NullVisibilityConverter
    Implements IValueConverter

#Region " IValueConverter Implement "

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' TryCast yields Nothing for any non-string value, so only a string with at least one
        ' character is Visible. Nothing, an empty string and values of any other type all collapse
        ' the element. A string of spaces still counts as Visible.
        Return If(String.IsNullOrEmpty(TryCast(value, String)), Visibility.Collapsed, Visibility.Visible)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function

#End Region

End Class

Public Class ExportFileIconConverter
    Implements IValueConverter

#Region " Properties "

    ''' <summary>
    ''' Per-instance cache of icons keyed by lower-cased file extension including its dot, such as
    ''' ".pdf". Entries are never removed, and the icons stay alive because their handles are read
    ''' again on every later Convert.
    ''' </summary>
    Private _icons As New Dictionary(Of String, System.Drawing.Icon)

#End Region

#Region " Methods "

#Region " IValueConverter Implement"

    ''' <summary>
    ''' Expects a PrintModeOutputFilePresenter. The extension of its FullPath is lower-cased, so
    ''' "Report.PDF" and "report.pdf" share one cache entry.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' extract icon form the specified file
        Dim _extension As String = IO.Path.GetExtension(TryCast(value, Global.SolbeLia.ObveVik.PrintModeOutputFilePresenter).FullPath).ToLower
        Dim _icon As System.Drawing.Icon = Nothing
        If Me._icons.ContainsKey(_extension) Then
            _icon = Me._icons.Item(_extension)
        End If
        If _icon Is Nothing Then
            ' On a cache miss, an empty temp file is created and renamed to DefaultIcon plus the
            ' extension in the temp folder. The shell's associated icon for that file type is then
            ' read from a real file, without touching the presenter's own path.
            Dim _tempFilePath = IO.Path.GetTempFileName
            Dim _newFileName = "DefaultIcon" & _extension
            Dim _newFilePath = IO.Path.Combine(IO.Path.GetDirectoryName(_tempFilePath), _newFileName)
            ' If a file with that name already sits in the temp folder, it is reused and the fresh
            ' temp file is deleted instead, since File.Move throws when the destination exists.
            If Not IO.File.Exists(_newFilePath) Then
                IO.File.Move(_tempFilePath, _newFilePath)
            Else
                IO.File.Delete(_tempFilePath)
            End If
            _icon = System.Drawing.Icon.ExtractAssociatedIcon(_newFilePath)
            Me._icons.Item(_extension) = _icon
            ' The renamed temp file is removed once its icon has been read and cached.
            IO.File.Delete(_newFilePath)
        End If
        ' A new BitmapSource is built from the cached icon's handle on every call. The icon itself
        ' is not disposed, because the cache keeps using it.
        Return System.Windows.Interop.Imaging.CreateBitmapSourceFromHIcon(_icon.Handle, System.Windows.Int32Rect.Empty, System.Windows.Media.Imaging.BitmapSizeOptions.FromEmptyOptions)

    End Function


    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function


#End Region

#End Region


End Class

Public Class ExportIconConverter
    Implements IValueConverter


#Region " Methods "

#Region " IValueConverter Implement "

    ''' <summary>
    ''' Uses the same temp-file approach as ExportFileIconConverter, but for the ExportSection's
    ''' DefaultFileExtension, appended as-is after DefaultIcon. There is no cache, so every call
    ''' creates, renames and deletes a file.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' extract icon form the specified file
        Dim _extension As String = TryCast(value, ExportCommand).ExportSection.DefaultFileExtension
        Dim _tempFilePath = IO.Path.GetTempFileName
        Dim _newFileName = "DefaultIcon" & _extension
        Dim _newFilePath = IO.Path.Combine(IO.Path.GetDirectoryName(_tempFilePath), _newFileName)
        If Not IO.File.Exists(_newFilePath) Then
            IO.File.Move(_tempFilePath, _newFilePath)
        Else
            IO.File.Delete(_tempFilePath)
        End If
        Dim _icon As System.Drawing.Icon = System.Drawing.Icon.ExtractAssociatedIcon(_newFilePath)
        IO.File.Delete(_newFilePath)

        Dim _source = System.Windows.Interop.Imaging.CreateBitmapSourceFromHIcon(_icon.Handle, System.Windows.Int32Rect.Empty, System.Windows.Media.Imaging.BitmapSizeOptions.FromEmptyOptions)
        ' Disposed once its handle has been turned into a BitmapSource, since nothing else keeps a
        ' reference to this icon.
        _icon.Dispose()
        Return _source

    End Function


    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function

#End Region

#End Region


End Class

#Region " Table Converters "

Public Class TableItemLevelToMarginConverter
    Implements IValueConverter

#Region " IValueConverter Implement "

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim _level As Integer = CInt(value)
        ' Each nesting level indents by 20 units on the left, while the other three sides stay at
        ' 1. For example, level 3 gives Thickness(60, 1, 1, 1).
        Return New Thickness(_level * 20, 1, 1, 1)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function

#End Region

End Class

#End Region

#Region " Debugging Items "

''' <summary>
''' ContentProperty lets the XAML children of this selector go straight into the Templates
''' dictionary, each child under its x:Key.
''' </summary>
<ContentProperty("Templates")>
Public Class TemplateSelector
    Inherits DataTemplateSelector

#Region " Properties "

    Public Property Templates As Dictionary(Of String, DataTemplate) = New Dictionary(Of String, DataTemplate)

#End Region

Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate
    ' Looks up the item's runtime type Name without its namespace, so two types with the same
    ' short name share a template. The item must not be Nothing, because GetType is called on it.
    ' Unmatched types fall back to the base selector.
    If Templates.ContainsKey(item.GetType.Name) Then
        Return Templates.Item(item.GetType.Name)
    Else
        Return MyBase.SelectTemplate(item, container)
    End If

End Function

End Class


''' <summary>
''' Maps a bound Boolean to one of two values of type T set in XAML, and maps back. Subclasses fix T
''' and can override DoConvert or DoConvertBack.
''' </summary>
Public Class TypedBooleanConverter(Of T)
    Inherits DependencyObject
    Implements IValueConverter

#Region " Properties "

    Public Property ValueWhenTrue As T
    Public Property ValueWhenFalse As T

#End Region

#Region " Methods "

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return DoConvert(value, targetType, parameter, culture)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return DoConvertBack(value, targetType, parameter, culture)
    End Function

    ''' <summary>
    ''' Returns True only when the target value equals ValueWhenTrue. Anything else, including
    ''' ValueWhenFalse, Nothing or an unrelated value, gives False. For a value type T the IsNot
    ''' Nothing test always passes, so only reference types skip the comparison when ValueWhenTrue
    ''' is unset.
    ''' </summary>
    Protected Overridable Function DoConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Boolean
        If ValueWhenTrue IsNot Nothing Then
            If ValueWhenTrue.Equals(value) Then
                Return True
            End If
        End If

        Return False
    End Function

    Protected Overridable Function DoConvert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As T
        Dim _val As T

        ' Only a boxed Boolean True selects ValueWhenTrue. Nothing, False, the string "True" and
        ' the number 1 all give ValueWhenFalse.
        If value IsNot Nothing AndAlso Object.Equals(value, True) Then
            _val = Me.ValueWhenTrue
        Else
            _val = Me.ValueWhenFalse
        End If

        Return _val
    End Function

#End Region

End Class

Public Class BooleanToStringConverter
    Inherits TypedBooleanConverter(Of String)

#Region " Methods "

    ''' <summary>
    ''' Compares text with ValueWhenTrue case-insensitively under the current culture, so
    ''' ValueWhenTrue "Yes" with input "YES" gives True. Nothing is compared as an empty string, and
    ''' a non-string value is compared by its ToString text.
    ''' </summary>
    Protected Overrides Function DoConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Boolean
        Dim str As String = String.Empty
        If value IsNot Nothing Then
            str = value.ToString
        End If

        If ValueWhenTrue IsNot Nothing AndAlso String.Equals(ValueWhenTrue, str, StringComparison.CurrentCultureIgnoreCase) Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region

End Class


''' <summary>
''' An unset ValueWhenTrue or ValueWhenFalse defaults to Visibility.Visible, the enumeration's zero
''' value.
''' </summary>
Public Class BooleanToVisibilityConverter
    Inherits TypedBooleanConverter(Of Visibility)
End Class

''' <summary>
''' An unset ValueWhenTrue or ValueWhenFalse defaults to 0.
''' </summary>
Public Class BooleanToDoubleConverter
    Inherits TypedBooleanConverter(Of Double)

End Class

Public Class BooleanValueInverterConverter

    Implements IValueConverter

#Region " IValueConverter Implement "

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' Both directions negate the value after CBool. Nothing reads as False and so becomes
        ' True, the strings "True" and "False" are parsed, and other text throws.
        Return Not CBool(value)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Not CBool(value)
    End Function

#End Region

End Class

''' <summary>
''' One entry for TypeTemplateSelector. Type holds a runtime type name without its namespace,
''' compared exactly and case-sensitively with the item's type name.
''' </summary>
Public Class TypeTemplate
    Public Property Template As DataTemplate
    Public Property Type As String
End Class

Public Class TypeTemplateSelector
    Inherits DataTemplateSelector

    Public Property Templates As ArrayList
    Public Property NullTemplate As String

    Public Overrides Function SelectTemplate(ByVal item As Object, ByVal container As System.Windows.DependencyObject) As System.Windows.DataTemplate
        Dim element As FrameworkElement = TryCast(container, FrameworkElement)

        ' A Nothing item gets the resource whose key is NullTemplate, searched from the container
        ' upward. The container must be a FrameworkElement, and FindResource throws if the key is
        ' not found.
        If (item Is Nothing) Then
            Return TryCast(element.FindResource(Me.NullTemplate), DataTemplate)
        Else
            ' Entries are scanned in list order, and the first TypeTemplate whose Type equals the
            ' item's short type name wins. Entries of any other type are skipped.
            For Each __template As Object In Me.Templates
                Dim template As TypeTemplate = TryCast(__template, TypeTemplate)
                If Not (template Is Nothing) AndAlso (item.GetType().Name = template.Type) Then
                    Return template.Template
                End If
            Next
        End If

        ' No matching entry yields Nothing; unlike TemplateSelector, there is no fallback to the
        ' base selector.
        Return Nothing
    End Function

End Class

#End Region

#Region " Object Converters "

Public Class UriConverter
    Implements IValueConverter

#Region " Properties "

    ''' <summary>
    ''' Single shared instance. The private constructor prevents other instances, so XAML reaches
    ''' this one through UriConverterExtension or Instance.
    ''' </summary>
    Private Shared _instance As New UriConverter

    Private Sub New()

    End Sub

    Public Shared ReadOnly Property Instance() As UriConverter
        Get
            Return _instance
        End Get
    End Property

#End Region

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' The value must be a Uri; Nothing gives Nothing.
        Return If(value Is Nothing, Nothing, CType(value, Uri).ToString)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Dim _uri As Uri = Nothing
        ' Only absolute text becomes a Uri. Relative or malformed text, and Nothing, leave _uri as
        ' Nothing, which is returned to the source instead of an exception being thrown.
        Uri.TryCreate(CStr(value), UriKind.Absolute, _uri)

        Return _uri
    End Function


End Class
#End Region

' Turns a bound byte array holding encoded image data into a frozen BitmapImage for display. Any
' value that is not a byte array gives Nothing, and ConvertBack does not convert back.
Imports System.IO
Imports System.Windows.Data
Imports System.Globalization
Imports System.Windows.Media.Imaging

Public Class ByteArrayToBitmapImageConverter
	Implements IValueConverter

	Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
		If value Is Nothing OrElse TypeOf value Is Byte() = False Then
			Return Nothing
		End If

		Dim bytes = DirectCast(value, Byte())
		Dim result = New BitmapImage()

		Using stream As New MemoryStream(bytes)
			stream.Seek(0, SeekOrigin.Begin)
			result.BeginInit()
			result.CreateOptions = BitmapCreateOptions.PreservePixelFormat
			' OnLoad makes EndInit read the whole stream right away, so the bitmap stays usable
			' after the Using block disposes the MemoryStream.
			result.CacheOption = BitmapCacheOption.OnLoad
			result.UriSource = Nothing
			result.StreamSource = stream
			result.EndInit()
		End Using

		' Freezing makes the image read-only and lets threads other than the one that built it use
		' it.
		result.Freeze()
		Return result
	End Function

	Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
		Throw New NotImplementedException
	End Function
End Class

Imports System.Windows.Media

''' <summary>
''' Returns a WPF ImageSource, so the converter can hand the result straight to an image
''' binding.
''' </summary>
Public Interface IImageResource

    ''' <summary>
    ''' Gets an image. This method is used by the image source view converter class.
    ''' </summary>
    ''' <param name="resourceKey">Unique key that identifies the image.</param>
    Function GetImage(resourceKey As String) As ImageSource

End Interface

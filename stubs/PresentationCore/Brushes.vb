' Stands in for the brushes of WPF's PresentationCore (System.Windows.Media) where the runtime has no WPF (Mono), so
' that presenters whose rows carry a background (the item grids of the tables and their exports) load. A solid colour
' brush keeps its colour and writes it as WPF does ("#AARRGGBB"); nothing is drawn.
Namespace System.Windows.Media

    Public Structure Color

        Public Property A As Byte
        Public Property R As Byte
        Public Property G As Byte
        Public Property B As Byte

        Public Shared Function FromArgb(a As Byte, r As Byte, g As Byte, b As Byte) As Color
            Return New Color With {.A = a, .R = r, .G = g, .B = b}
        End Function

        Public Overrides Function ToString() As String
            Return String.Format("#{0:X2}{1:X2}{2:X2}{3:X2}", A, R, G, B)
        End Function

    End Structure

    Public MustInherit Class Brush
    End Class

    Public NotInheritable Class SolidColorBrush
        Inherits Brush

        Public Sub New(color As Color)
            Me.Color = color
        End Sub

        Public Property Color As Color

        Public Overrides Function ToString() As String
            Return Color.ToString()
        End Function

    End Class

    ''' <summary>The named brushes the callers use, one shared instance each, as WPF hands them out.</summary>
    Public NotInheritable Class Brushes

        Public Shared ReadOnly Property Transparent As New SolidColorBrush(Color.FromArgb(0, 255, 255, 255))
        Public Shared ReadOnly Property White As New SolidColorBrush(Color.FromArgb(255, 255, 255, 255))
        Public Shared ReadOnly Property MistyRose As New SolidColorBrush(Color.FromArgb(255, 255, 228, 225))
        Public Shared ReadOnly Property LightYellow As New SolidColorBrush(Color.FromArgb(255, 255, 255, 224))

    End Class

    ''' <summary>
    ''' Reads a brush from text: "#AARRGGBB", "#RRGGBB" or the name of one of the brushes above.
    ''' </summary>
    Public Class BrushConverter

        Public Function ConvertFromString(value As String) As Object
            Dim text = If(value, String.Empty).Trim()
            If text.StartsWith("#") AndAlso (text.Length = 7 OrElse text.Length = 9) Then
                Dim argb = Convert.ToUInt32(text.Substring(1), 16) Or If(text.Length = 7, &HFF000000UI, 0UI)
                Return New SolidColorBrush(Color.FromArgb(CByte(argb >> 24), CByte((argb >> 16) And &HFFUI), CByte((argb >> 8) And &HFFUI), CByte(argb And &HFFUI)))
            End If
            Dim named = GetType(Brushes).GetProperty(text, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.IgnoreCase)
            If named Is Nothing Then Throw New FormatException("Token is not valid: " & text)
            Return named.GetValue(Nothing)
        End Function

    End Class

End Namespace

''' <summary>
''' Unit factors shared by the SolidWorks contexts.
''' </summary>
Public NotInheritable Class Constants

    ''' <summary>
    ''' Pounds in one kilogram: a mass in pounds divided by this gives kilograms.
    ''' </summary>
    Public Const PoundsPerKg As Double = 2.2046226218487757

    Private Sub New()
    End Sub

End Class

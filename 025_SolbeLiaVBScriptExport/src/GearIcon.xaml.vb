Public Partial Class GearIcon
    ''' <summary>
    ''' The gear drawing lives entirely in XAML; this only loads it.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' Insert code required on object creation below this point.
    End Sub
End Class

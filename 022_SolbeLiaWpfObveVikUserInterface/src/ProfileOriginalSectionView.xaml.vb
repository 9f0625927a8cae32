''' <summary>
''' The original section of a profile command.
''' </summary>
Partial Public Class ProfileOriginalSectionView

    Public Sub New()
        InitializeComponent()
    End Sub

End Class

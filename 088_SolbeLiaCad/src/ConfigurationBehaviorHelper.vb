''' <summary>
''' Enum helper specialized for ConfigurationBehavior, adding nothing beyond base construction.
''' </summary>
Public Class ConfigurationBehaviorHelper
    Inherits Wpf.EnumHelper(Of Interfaces.ConfigurationBehavior)
    Public Sub New()
        MyBase.New()
    End Sub
End Class

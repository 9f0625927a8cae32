' Exposes the control's embedded WPF ElementHost to callers through a read-only property.
Imports System.Windows
Imports System.Windows.Controls
Public Class ElementHostControl

    Public ReadOnly Property ElementHost() As System.Windows.Forms.Integration.ElementHost
        Get
            Return Me.ElementHost1
        End Get
    End Property

End Class

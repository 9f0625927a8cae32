Imports System.Runtime.InteropServices

''' <summary>
''' The element host control that a task pane creates by its Guid, or that the add-in creates itself;
''' Instance is the ElementHost that takes the WPF view as its Child.
''' </summary>
<ComVisible(True), Guid(ElementHost2.Guid)>
Public Class ElementHost2
    Inherits ElementHostControl

    Public Const Guid As String = "e6939250-dfbb-413b-94f5-7e4f04f1fcb8"

    Public ReadOnly Property Instance() As System.Windows.Forms.Integration.ElementHost
        Get
            Return Me.ElementHost
        End Get
    End Property

End Class

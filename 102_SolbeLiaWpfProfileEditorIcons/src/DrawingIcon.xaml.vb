Imports System.Windows.Controls

Partial Public Class DrawingIcon
	Inherits UserControl

	''' <summary>
	''' The XAML root is a UserControl, so Inherits must stay UserControl.
	''' </summary>
	Public Sub New()

		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.

	End Sub

End Class

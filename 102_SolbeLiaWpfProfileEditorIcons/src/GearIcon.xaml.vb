Imports System.Windows.Controls

Partial Public Class GearIcon
	Inherits UserControl

	''' <summary>
	''' LayoutRoot is Nothing until InitializeComponent has assigned it from markup.
	''' </summary>
	Public Sub New()

		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.

	End Sub

End Class

Imports System.Windows.Controls

''' <summary>
''' Interaction logic for VariableCommandsView.xaml
''' </summary>
Public Class VariableCommandsView : Inherits UserControl

End Class

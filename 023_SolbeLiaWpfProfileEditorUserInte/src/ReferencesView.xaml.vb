Imports System.Windows.Controls

''' <summary>
''' Interaction logic for Views/ReferencesView.xaml
''' </summary>
Public Class ReferencesView
    Inherits UserControl

    ''' <summary>
    ''' InitializeComponent loads the XAML; nothing declared there exists before this call.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub
End Class

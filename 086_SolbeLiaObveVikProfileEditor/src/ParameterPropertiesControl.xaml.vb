Imports System.Windows.Controls


''' <summary>
''' Interaction logic for ParameterPropertiesControl.xaml
''' </summary>
Partial Public Class ParameterPropertiesControl
    Inherits UserControl

    ''' <summary>
    ''' DataTypeComboBox is Nothing until InitializeComponent has run.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub
End Class

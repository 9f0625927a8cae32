Imports System.Windows.Controls

''' <summary>
''' Represents the control for groups of parameters.
''' </summary>
Partial Public Class ParameterDefinitionGroupControl

    ''' <summary>
    ''' Creates a new instance of the <see cref="ParameterDefinitionGroupControl" />
    ''' class.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class

#Region "Imports"
Imports System.ComponentModel

#End Region

#Region "Types"

'''	<summary>
'''	Interaction logic for LegacyNumberGeneratorPropertiesControl.xaml
'''	</summary>
Partial Public Class LegacyNumberGeneratorPropertiesControl : Inherits UserControl

#Region "Construction"
    '''	<summary>
    '''	Initializes a new instance.
    '''	</summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub
#End Region

End Class

#End Region

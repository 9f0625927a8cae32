#Region "Imports"

#End Region

#Region "Types"

'''	<summary>
'''	Interaction logic for XmlDataSourcePropertiesControl.xaml
'''	</summary>
Partial Public Class XmlDataSourcePropertiesControl : Inherits UserControl

#Region "Construction"
    '''	<summary>
    '''	Initializes a new instance.
    '''	</summary>
    Public Sub New()

        ' Initialize the UI components.
        InitializeComponent()

    End Sub
#End Region

#Region "Methods"

#End Region

End Class

#End Region

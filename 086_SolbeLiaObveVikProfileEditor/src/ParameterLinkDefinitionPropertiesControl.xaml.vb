Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.Library.Settings

Partial Public Class ParameterLinkDefinitionPropertiesControl

	Inherits UserControl

End Class

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports SolbeLia.Cad.Proxies
Imports SolbeLia.Library.AppLib
Imports SolbeLia.Library.AppLib.WpfHelpers
Imports QuaneniaSoftware.Windows.Controls.Ribbon
Imports SolbeLia.Wpf.Helpers

''' <summary>
''' Interaction logic for EditPropertiesTree.xaml
'''</summary>

Public Class EditPropertiesTree
End Class

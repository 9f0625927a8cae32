Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows
Imports System.Windows.Controls
' Imports Microsoft.Windows.Controls

''' <summary>
''' Data grid template column.
'''</summary>

Public Class TemplateColumn
    Inherits System.Windows.Controls.DataGridTemplateColumn
End Class
#Region "Column: Header"

''' <summary>
''' ColumnHeader column element data.
''' </summary>

Public Class ColumnHeader

#Region "Constructor"

    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    Friend Sub New(ByVal sourceElement As XElement, ByVal selectedItem As SolbeLia.Cad.Proxies.SelectedItemProxy)
        ' Both values are stored as given, without null checks. The properties expose no setters,
        ' so an instance keeps them for its lifetime.
        Me._sourceElement = sourceElement
        Me._selectedItem = selectedItem
    End Sub

#End Region

#Region "Property: SelectedItemProxy"

    ''' <summary>
    ''' Only code in this assembly can create instances, through the Friend constructor.
    ''' </summary>
    Private _selectedItem As SolbeLia.Cad.Proxies.SelectedItemProxy
    ''' <summary>
    ''' Gets the object in cad referenced by the SourceElement
    ''' </summary>
    Public ReadOnly Property SelectedItemProxy() As SolbeLia.Cad.Proxies.SelectedItemProxy
        Get
            Return Me._selectedItem
        End Get
    End Property

#End Region

#Region "Property: SourceElement"

    Private _sourceElement As XElement
    ''' <summary>
    ''' Gets the XElement object that represents the column in the xml.
    ''' </summary>
    Public ReadOnly Property SourceElement() As XElement
        Get
            Return Me._sourceElement
        End Get
    End Property

#End Region

End Class

#End Region

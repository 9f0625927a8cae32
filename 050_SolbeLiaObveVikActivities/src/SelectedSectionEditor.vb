' Partial WPF user control that exposes its selected variable section through a read-only property
' backed by a private field.
Imports System.Activities.Presentation
Imports System.Activities.Presentation.Converters
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.ObveVik.Activities.Application

Partial Public Class SelectedSectionEditor
    Inherits UserControl

    ''' <summary>
    ''' Backing store for SelectedVariable; the property's getter returns this field and nothing
    ''' else.
    ''' </summary>
    Private _selectedVariable As SelectedSectionProperty(Of VariableSection)

    ''' <summary>
    ''' The selected variable.
    ''' </summary>
    Public ReadOnly Property SelectedVariable As SelectedSectionProperty(Of VariableSection)
        Get
            Return _selectedVariable
        End Get
    End Property

End Class

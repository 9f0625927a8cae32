' Defines the data table editor's routed commands and a panel that passes the selected DataTable
' element to its embedded DataTableEditor. When the DataContext changes, the old DataTable element
' gets the editor's state written back before it is detached. The new element is attached only if
' its local name is DataTable. The CanExecute handlers enable EditColumns only in Columns mode and
' EditRows only in Rows mode. The Executed handlers delegate to the editor.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Xml.Linq
Imports SolbeLia.Wpf.Controls


''' <summary>
''' Shared instances give XAML bindings and invoking controls the same command objects.
''' </summary>
Public Class DataTableEditorCommands

    Public Shared ReadOnly UpdateColumns As New RoutedCommand
    Public Shared ReadOnly FillTable As New RoutedCommand
    Public Shared ReadOnly EditRows As New RoutedCommand
    Public Shared ReadOnly EditColumns As New RoutedCommand

End Class

Partial Public Class DataTablePropertiesPanel
    Inherits UserControl

    Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        If e.Property Is FrameworkElement.DataContextProperty Then
            Dim source As XElement = TryCast(e.NewValue, XElement)
            Dim oldSource As XElement = TryCast(e.OldValue, XElement)
            ' The old element is only written back while it still has a parent, so elements
            ' already removed from the tree are skipped. UpdateSourceXml must run before
            ' SourceElement is cleared, or the pending edits would have no target.
            If oldSource IsNot Nothing AndAlso _
                    (oldSource.Parent IsNot Nothing And _
                    oldSource.Name.LocalName.Equals("DataTable")) Then
                DataTableEditor.UpdateSourceXml()
                DataTableEditor.SourceElement = Nothing
            End If
            ' For elements of any other name, the editor's source is left as the code above set
            ' it.
            If source IsNot Nothing AndAlso _
                    source.Name.LocalName.Equals("DataTable") Then
                DataTableEditor.SourceElement = source
            End If
        End If
    End Sub

    ''' <summary>
    ''' The command is disabled when the editor is Nothing. Marking the query handled stops it from
    ''' routing further up.
    ''' </summary>
    Private Sub CanEditColumns(sender As Object, e As CanExecuteRoutedEventArgs)
        If DataTableEditor Is Nothing Then
            e.CanExecute = False
        Else
            If DataTableEditor.EditMode = Editing.Columns Then
                e.CanExecute = True
            Else
                e.CanExecute = False
            End If
        End If
        e.Handled = True
    End Sub
    Private Sub EditColumns(sender As Object, e As ExecutedRoutedEventArgs)
        DataTableEditor.EditColumns()
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Same rule as CanEditColumns, but keyed on Rows mode.
    ''' </summary>
    Private Sub CanEditRows(sender As Object, e As CanExecuteRoutedEventArgs)
        If DataTableEditor Is Nothing Then
            e.CanExecute = False
        Else
            If DataTableEditor.EditMode = Editing.Rows Then
                e.CanExecute = True
            Else
                e.CanExecute = False
            End If
        End If
        e.Handled = True
    End Sub
    Private Sub EditRows(sender As Object, e As ExecutedRoutedEventArgs)
        DataTableEditor.EditRows()
        e.Handled = True
    End Sub

End Class

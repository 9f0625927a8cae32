' Template column whose cells show, for a ParameterInfo row, the Parameter the document stores for
' the configuration held in the column's Header. Both the display and the editing path let the
' base class build the element from its template, then replace its content with that Parameter.
' Rows that are not ParameterInfo keep the base content. Exceptions are written to the trace and
' the element is still returned, so one failing cell does not stop the grid.
#Region " Imports "

Imports System.Windows
Imports System.Windows.Controls

' Imports Microsoft.Windows.Controls

Imports SolbeLia.Cad

#End Region

Public Class TemplateColumn
    Inherits DataGridTemplateColumn

#Region " Methods "
    Protected Overrides Function GenerateElement( _
            ByVal cell As System.Windows.Controls.DataGridCell, _
            ByVal dataItem As Object) _
            As System.Windows.FrameworkElement

        Dim element As FrameworkElement = MyBase.GenerateElement(cell, dataItem)
        Try
            Dim param As ParameterInfo = TryCast(dataItem, ParameterInfo)
            If param IsNot Nothing Then
                ' A header that is not a Configuration, such as that of the header-less column
                ' ConfigurationAwareDataGrid adds, gives Nothing here.
                Dim conf As Configuration = TryCast(cell.Column.Header, Configuration)
                Dim p As Parameter = param.Feature.Document.ParameterValues(param, conf)

                ' DirectCast throws if the base element is not a ContentPresenter; the Catch logs
                ' it and the template's own content stays.
                DirectCast(element, ContentPresenter).Content = p

            End If
        Catch ex As Exception
            Trace.WriteLine("Error: " & ex.Message)
        End Try
        Return element
    End Function

    Protected Overrides Function GenerateEditingElement( _
        ByVal cell As System.Windows.Controls.DataGridCell, _
        ByVal dataItem As Object) _
        As System.Windows.FrameworkElement

        Dim element As FrameworkElement = MyBase.GenerateEditingElement(cell, dataItem)
        Try
            Dim param As ParameterInfo = TryCast(dataItem, ParameterInfo)
            If param IsNot Nothing Then
                Dim conf As Configuration = TryCast(cell.Column.Header, Configuration)
                ' Same lookup as the display path, so editing starts from the Parameter the cell
                ' showed.
                Dim p As Parameter = param.Feature.Document.ParameterValues(param, conf)

                DirectCast(element, ContentPresenter).Content = p

            End If
        Catch ex As Exception
            Trace.WriteLine("Error: " & ex.Message)
        End Try
        Return element
    End Function

#End Region

End Class

' Presents one table row section. Its default indexer reads and writes cell values by column
' reference.
Imports SolbeLia.ObveVik

Public Class TableRowSectionPresenter
    Inherits ProfileSectionPresenter(Of TableRowSection)

    Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer, section As TableRowSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New TableRowEditorPresenter(Me, editorClosed)
    End Function

    Friend Overrides Sub UpdateHeader()
        ' With no columns, the header is the section name. Otherwise it is the row's value in the
        ' first column.
        If Section.Columns.Count = 0 Then
            Header = Section.Name
        Else
            Header = Section.Value(Section.Columns.First.Id)

        End If

    End Sub

    ''' <summary>
    ''' Passes reads and writes through to the section by column reference.
    ''' </summary>
    Default Public Property Value(columnRef As String) As String


        Get
            Return Section.Value(columnRef)
        End Get
        Set(value As String)
            Trace.WriteLine("Setting column value to " & value)
            Section.Value(columnRef) = value
            ' Refreshing after every write keeps the header in step when the first column's value
            ' changes.
            UpdateHeader()
        End Set

    End Property


End Class

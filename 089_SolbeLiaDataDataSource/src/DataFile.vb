' Base for file-backed table sources. Assigning a new FileName immediately refills the table that
' this source's TableRef names in the owning data source's DataSet, if such a table exists.
Imports SolbeLia.Interfaces.Data

Public MustInherit Class DataFile
    Inherits DataTableSource

    Private _fileName As String

    Protected Sub New()
    End Sub

    Public Property FileName() As String
        Get
            Return _fileName
        End Get
        Set(ByVal value As String)
            ' Only a real change triggers a refill; assigning the same name does nothing.
            If _fileName <> value Then
                _fileName = value
                UpdateTable()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Skipped silently when no DataSource or DataSet is attached, or when no table matches
    ''' TableRef.
    ''' </summary>
    Private Sub UpdateTable()
        If DataSource IsNot Nothing AndAlso DataSource.DataSet IsNot Nothing Then

            Dim linq = DataSource.DataSet.Tables.Cast(Of Object)().Where(Function(dt) DirectCast(dt, DataTable).Id = Me.TableRef).[Select](Function(dt) DirectCast(dt, DataTable))

            If linq.Count > 0 Then
                Me.FillTable(linq.First(), True)
            End If
        End If
    End Sub
End Class

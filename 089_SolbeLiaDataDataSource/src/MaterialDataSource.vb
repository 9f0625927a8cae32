' Fills one table from several files by pointing the inherited FileName at each in turn and
' appending its rows.
Imports System.Xml.Xsl
Imports SolbeLia.Library.Xml

Public Class MaterialDataSource


    Inherits XmlFile

    Public Sub New()

    End Sub

    Private _fileNames As New List(Of String)
    Private _filling As Boolean

    Public ReadOnly Property FileNames As List(Of String)
        Get
            Return _fileNames
        End Get
    End Property


    Public Overrides Function FillTable(table As DataTable, fillData As Boolean) As Boolean
        If table Is Nothing Then
            Throw New ArgumentNullException("table")
        End If

        ' Setting FileName below makes DataFile.UpdateTable call this again; that call leaves the table to this one.
        If _filling Then
            Return True
        End If
        _filling = True
        Try
            ' The table is cleared only once, so rows from all files accumulate. With no file
            ' names the table stays empty and the result is True.
            table.Clear()

            Dim success = True

            For Each file In Me.FileNames
                Me.FileName = file
                ' And does not short-circuit, so later files are still read after one fails, and
                ' any single failure makes the result False.
                success = success And Me.FillTableData(table, fillData)
            Next

            Me.FileName = String.Empty

            Return success
        Finally
            _filling = False
        End Try
    End Function

End Class

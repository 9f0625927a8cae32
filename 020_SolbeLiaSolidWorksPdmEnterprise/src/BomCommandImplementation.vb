' Turns a vault file's bill of materials into rows of invariant-culture strings and stores them on
' the command. Each class resolves its file through the inherited EffectivePdmPath after the base
' Execute has logged in. It then optionally adds a header of column names in FullData mode and
' writes one string array per BOM row to BomRows. The computed variant takes version,
' configuration and nullable flags and can keep only top-level rows. The derived variant looks a
' BOM up by name and fails if it is absent.
Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Linq
Imports System.Threading

Imports SolbeLia.Interfaces
Imports SolbeLia.Interfaces.Cad

Public Class PdmBomCommandImplementation
    Inherits PdmFileCommandImplementation(Of PdmBomCommand)
    Public Sub New(info As PdmBomCommand)
        MyBase.New(info)
    End Sub

    ''' <summary>
    ''' MyBase.Execute must run first because it performs the automatic login that the vault calls
    ''' below depend on.
    ''' </summary>
    Public Overrides Sub Execute(token As CancellationToken)
        MyBase.Execute(token)

        Dim pdmFile As File = Me.Vault.GetFile(Me.EffectivePdmPath)

        ' When the vault returns no file, nothing is written and BomRows keeps its previous value.
        If pdmFile IsNot Nothing Then
            Dim version As Integer = Me.Command.Version
            Dim fullDataFlag As Boolean = Me.Command.ResultListMode = ListMode.FullData
            Dim name As String = Me.Command.Name
            Dim configuration As String = Me.Command.Configuration
            ' Unset nullable flags (AsBuilt, TopLevelOnly, ShowSelected) count as False.
            Dim asBuilt As Boolean = False
            If (Me.Command.AsBuilt.HasValue) Then
                asBuilt = Me.Command.AsBuilt
            End If
            Dim topLevelOnlyFlag As Boolean = False
            If (Me.Command.TopLevelOnly.HasValue) Then
                topLevelOnlyFlag = Me.Command.TopLevelOnly
            End If
            Dim showSelected As Boolean = False
            If Me.Command.ShowSelected.HasValue Then
                showSelected = Me.Command.ShowSelected
            End If

            Dim bom As EpdmBom = pdmFile.GetComputedBom(version, name, configuration, asBuilt, showSelected)
            Dim rowList As New List(Of String())
            ' The header row exists only in FullData mode, so a reader must know the mode to tell
            ' whether row 0 is data.
            If fullDataFlag Then
                Dim columnList As New List(Of String)
                columnList.AddRange(bom.ColumnNames.ToArray())
                rowList.Add(columnList.ToArray())
            End If
            For Each row As BomRow In bom.Rows
                ' With TopLevelOnly set, only rows at Level 0 or 1 pass. For example, levels 0, 1,
                ' 2, 1 yield three rows.
                If Not topLevelOnlyFlag Or (row.Level = 0 Or row.Level = 1) Then
                    Dim columnList As New List(Of String)
                    ' Cells follow the key order of RawValues, so they line up with the header
                    ' only if ColumnNames uses that same order; a Nothing value becomes an empty
                    ' string.
                    For Each key As String In row.RawValues.Keys
                        Dim value As String = Convert.ToString(row.RawValues(key), CultureInfo.InvariantCulture)
                        columnList.Add(value)
                    Next
                    rowList.Add(columnList.ToArray())
                End If

            Next
            Me.Command.BomRows = rowList
        End If
    End Sub
End Class

Public Class PdmCadBomCommandImplementation
    Inherits PdmFileCommandImplementation(Of PdmCadBomCommand)
    Public Sub New(info As PdmCadBomCommand)
        MyBase.New(info)
    End Sub

    Public Overrides Sub Execute(token As CancellationToken)
        MyBase.Execute(token)

        Dim pdmFile As File = Me.Vault.GetFile(Me.EffectivePdmPath)

        If pdmFile IsNot Nothing Then
            Dim fullDataFlag As Boolean = Me.Command.ResultListMode = ListMode.FullData
            Dim name As String = Me.Command.Name

            Dim bom As EpdmBom = pdmFile.GetDerivedBom(name)

            ' A missing derived BOM is an error here rather than an empty result.
            If (bom Is Nothing) Then
                Throw New PdmCadBomException(String.Format("Bom '{0}' not found on file '{1}'", name, pdmFile.Name))
            End If
            Dim rowList As New List(Of String())
            If fullDataFlag Then
                Dim columnList As New List(Of String)
                columnList.AddRange(bom.ColumnNames.ToArray())
                rowList.Add(columnList.ToArray())
            End If
            ' No level filter applies here, so every row of the derived BOM is emitted.
            For Each row As BomRow In bom.Rows
                Dim columnList As New List(Of String)
                For Each key As String In row.RawValues.Keys
                    Dim value As String = Convert.ToString(row.RawValues(key), CultureInfo.InvariantCulture)
                    columnList.Add(value)
                Next
                rowList.Add(columnList.ToArray())
            Next
            Me.Command.BomRows = rowList
        End If
    End Sub
End Class

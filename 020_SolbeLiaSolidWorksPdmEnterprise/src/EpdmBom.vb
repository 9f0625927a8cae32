Imports SolbeLia.ObveVik.Activities.Api

''' <summary>
''' A bill of materials read from the vault: its column captions and its rows in the order read.
''' </summary>
Public Class EpdmBom
    Implements IEpdmBom

    Public Property BomType As BomType

    Public ReadOnly Property ColumnNames As New List(Of String)

    Public ReadOnly Property Rows As New List(Of BomRow)

    Private ReadOnly Property IEpdmBom_Rows As IEnumerable(Of IEpdmBomRow) Implements IEpdmBom.Rows
        Get
            Return Rows
        End Get
    End Property
End Class

''' <summary>
''' One named value of a BOM row.
''' </summary>
Public Class BomRowVariable
    Implements IEpdmBomRowVariable

    Public Property Name As String Implements IEpdmBomRowVariable.Name
    Public Property Value As Object Implements IEpdmBomRowVariable.Value
End Class

''' <summary>
''' A rule by which two BOM rows count as the same: the values of the named row variable, or with
''' "@Quantity" (as in BomRow.DisplayName) the quantities, compared as text without case.
''' Description is the reason given when they differ.
''' </summary>
Public Class ComparisonRule

    Public Sub New(name As String, description As String)
        Me.Name = name
        Me.Description = description
    End Sub

    Public ReadOnly Property Name As String

    Public ReadOnly Property Description As String

    Public Function AreEqual(row1 As BomRow, row2 As BomRow) As Boolean
        Return String.Equals(ValueOf(row1), ValueOf(row2), StringComparison.InvariantCultureIgnoreCase)
    End Function

    Private Function ValueOf(row As BomRow) As String
        If String.Equals(Name, "@QUANTITY", StringComparison.InvariantCultureIgnoreCase) Then Return CStr(row.Quantity)
        Dim rowVariable = row.Variable(Name)
        Return If(rowVariable Is Nothing, String.Empty, CStr(rowVariable.Value))
    End Function
End Class

' Wraps an Excel range as a presenter and builds one from an address through the Create factory. A
' "Sheet!Range" address is resolved through the named worksheet, and any other address through the
' workbook's defined names. Known COM error codes become RangeNotFoundException,
' WorksheetNotFoundException or ConnectionLostException. Multi-cell results become ListRange and
' single cells SingleCellRange. The constructor stores the live COM range and rewrites Address
' into a sheet-qualified A1 form, and Dispose releases that COM reference.
Imports Microsoft.VisualStudio.Tools.Applications.Runtime
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop

Friend MustInherit Class RangePresenter
    Inherits ExcelPresenterBase
    Implements IRange

    Private _parent As Workbook
    Private _nativeRange As Excel.Range
    Private _address As String

    ''' <summary>
    ''' Returns Nothing for a null or empty address, for a missing worksheet object or for a missing
    ''' name.
    ''' </summary>
    Friend Shared Function Create(ByVal parent As Workbook, ByVal address As String, ByVal transpose As Boolean) As RangePresenter
        If String.IsNullOrEmpty(address) Then
            Return Nothing
        End If

        If address.Contains("!") Then
            ' address contains the sheet name e.g. Sheet1!A2
            Dim parts = address.Split("!"c)
            Dim sheetName = parts(0)
            Dim rangeName = parts(1)

            Dim nativeRange As Excel.Range = Nothing
            Dim nativeWorkbook As Excel.Workbook = parent.InteropWorkbook

            Using New ExcelHelper()
                Try
                    Dim nativeSheet = DirectCast(nativeWorkbook.Worksheets.Item(sheetName), Excel.Worksheet)

                    If nativeSheet IsNot Nothing Then
                        Try
                            nativeRange = nativeSheet.Range(rangeName)
                        Catch ex As Runtime.InteropServices.COMException
                            ' Only this COMException is translated here. Others are rethrown into
                            ' the outer handler, so an Rpc error raised while resolving the range
                            ' also becomes ConnectionLostException.
                            Select Case ex.ErrorCode
                                Case -2146827284 ' Reference isn't valid
                                    Throw New RangeNotFoundException(String.Format("Range {0} was not found in sheet {1}", rangeName, sheetName), rangeName)
                                Case Else
                                    Throw
                            End Select
                        End Try
                    End If

                Catch ex As Runtime.InteropServices.COMException
                    Select Case ex.ErrorCode
                        Case -2147352565 ' The index is not valid
                            Throw New WorksheetNotFoundException(String.Format("Worksheet {0} was not found.", sheetName), sheetName)
                        Case -2147023174 ' Rpc error
                            Throw New ConnectionLostException("Connection to Excel is lost.", ex)
                        Case Else
                            Throw
                    End Select
                End Try
            End Using

            If nativeRange Is Nothing Then
                Return Nothing
            End If

            ' The choice depends on the text: "Sheet1!B2:B4" gives a ListRange, and "Sheet1!B2"
            ' gives a SingleCellRange.
            If rangeName.Contains(":") Then
                Return New ListRange(parent, rangeName, nativeRange, transpose)
            Else
                Return New SingleCellRange(parent, address, nativeRange)
            End If
        Else
            Using New ExcelHelper()
                Try
                    Dim nativeRange As Excel.Range
                    ' Without "!" the whole address is treated as a workbook-level defined name.
                    Dim nativeName As Excel.Name = parent.InteropWorkbook.Names.Item(address)

                    If nativeName Is Nothing Then
                        Return Nothing
                    End If

                    nativeRange = nativeName.RefersToRange

                    ' Here the choice depends on the cell count: a name referring to B2:B4 has 3
                    ' cells and gives a ListRange. Returning inside Using still disposes the
                    ' helper.
                    If nativeRange.Cells.Count > 1 Then
                        Return New ListRange(parent, address, nativeRange, transpose)
                    Else
                        Return New SingleCellRange(parent, address, nativeRange)
                    End If

                Catch ex As Runtime.InteropServices.COMException
                    Select Case ex.ErrorCode
                        Case -2147023174 ' Rpc error
                            Throw New ConnectionLostException("Connection to Excel is lost.", ex)
                        Case -2146827284 ' Name isn't valid
                            Throw New RangeNotFoundException(String.Format("Named Range {0} was not found.", address), address)
                        Case Else
                            Throw
                    End Select
                End Try
            End Using
        End If
    End Function

    Protected Sub New(ByVal parent As Workbook, ByVal address As String, ByVal nativeRange As Excel.Range)
        Me._parent = parent
        Me._address = address
        Me._nativeRange = nativeRange

        ' Overwrites the address passed in. Excel's default absolute A1 form makes a range at A2
        ' on Sheet1 read "Sheet1!$A$2", whichever form the caller used.
        Me._address = String.Format("{0}!{1}", nativeRange.Worksheet.Name, nativeRange.Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1))
    End Sub

    Friend ReadOnly Property Parent() As Workbook
        Get
            Return _parent
        End Get
    End Property

    Friend ReadOnly Property NativeRange() As Excel.Range
        Get
            Return _nativeRange
        End Get
    End Property

    Public ReadOnly Property Address As String Implements IRange.Address
        Get
            Return _address
        End Get
    End Property

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)

        ' The Nothing check and the reset below keep a second Dispose call from releasing the COM
        ' object again.
        If _nativeRange IsNot Nothing Then
            Marshal.ReleaseComObject(_nativeRange)
        End If

        _nativeRange = Nothing
    End Sub

    ''' <summary>
    ''' Check if given cell is contained in the range.
    ''' </summary>
    ''' <param name="range"></param>
    ''' <returns></returns>
    ''' <remarks>Parameter range must contain only one cell.</remarks>
    Friend MustOverride Function Contains(ByVal range As Excel.Range) As Boolean

    ''' <summary>
    ''' Declared Protected, so outside code reaches these notifications only through the IRange
    ''' interface.
    ''' </summary>
    Protected MustOverride Sub NotifyValueUpdated() Implements IRange.NotifyValueUpdated

    Protected MustOverride Sub NotifyCalculated() Implements IRange.NotifyCalculated
End Class

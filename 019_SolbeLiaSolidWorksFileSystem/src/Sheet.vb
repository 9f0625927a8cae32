' Wraps one Document Manager drawing sheet as a feature of its parent document and as an
' IDrawingSheet. The constructor takes a snapshot of the sheet name and of whether the sheet has
' any views. GetName, IDrawingSheet.Name and IsEmpty return those captured values instead of
' asking the native sheet again. NativeSheet gives code in the same assembly the raw sheet
' interface.
Imports SolbeLia.Cad
Imports SolbeLia.Interfaces.Cad

Public Class Sheet
    Inherits Feature
    Implements IDrawingSheet
    Private ReadOnly _sheet As Global.SolidWorks.Interop.swdocumentmgr.ISwDMSheet3

    Private _sheetName As String = String.Empty
    Private ReadOnly _isEmpty As Boolean

    Friend Sub New(parentDocument As Document, sheet As Global.SolidWorks.Interop.swdocumentmgr.ISwDMSheet3)

        MyBase.New(parentDocument)

        _sheet = sheet
        ' The name is read once here, so a later rename of the native sheet is not reflected by
        ' this object.
        _sheetName = _sheet.Name
        ' GetViews is declared on ISwDMSheet4, so the sheet object passed in must also implement
        ' that interface. Its result is treated as an Array.
        Dim views As Array = CType(CType(sheet, Global.SolidWorks.Interop.swdocumentmgr.ISwDMSheet4).GetViews(), Array)
        ' A missing views array or a zero-length one counts as empty; for example, a sheet with no
        ' views gives True.
        _isEmpty = views Is Nothing OrElse views.Length = 0
    End Sub

    Friend ReadOnly Property NativeSheet As Global.SolidWorks.Interop.swdocumentmgr.ISwDMSheet3
        Get
            Return _sheet
        End Get
    End Property

    Protected Overrides Function GetName() As String

        Return _sheetName

    End Function

    Public Overrides ReadOnly Property Type As FeatureType
        Get
            Return FeatureType.Sheet
        End Get
    End Property

    Private Function IDrawingSheet_Activate() As Boolean Implements IDrawingSheet.Activate
        Throw New NotImplementedException()
    End Function

    Private ReadOnly Property IDrawingSheet_Name As String Implements IDrawingSheet.Name
        Get
            Return _sheetName
        End Get
    End Property

    Public ReadOnly Property SheetSize As DrawingSheetSize Implements IDrawingSheet.SheetSize
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public ReadOnly Property Width As Double Implements IDrawingSheet.Width
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public ReadOnly Property Height As Double Implements IDrawingSheet.Height
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public ReadOnly Property IsEmpty As Boolean Implements IDrawingSheet.IsEmpty
        Get
            Return _isEmpty
        End Get
    End Property

    Public ReadOnly Property ReferencedConfiguration As String Implements IDrawingSheet.ReferencedConfiguration
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class

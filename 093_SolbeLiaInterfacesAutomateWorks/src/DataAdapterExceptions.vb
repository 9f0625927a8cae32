' Defines the error types raised around workbook data access. Every type derives from
' DataAdapterException, so one Catch of that type covers the whole family. Each class offers a
' message constructor, a message-plus-inner constructor and a serialization constructor that
' rebuilds it from SerializationInfo. The classes with extra data keep it in read-only fields.
' GetObjectData writes those fields under fixed string keys, and the serialization constructor
' reads them back under the same keys, so each key text must stay identical in both places.
Imports System
Imports System.Runtime.Serialization

''' <summary>
''' Serializable works together with the serialization constructor so a formatter can rebuild the
''' exception, for example across an AppDomain boundary.
''' </summary>
<Serializable>
Public Class DataAdapterException
    Inherits Exception

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, inner As Exception)
        MyBase.New(message, inner)
    End Sub


    ''' <summary>
    ''' The runtime calls this during deserialization; it only restores base Exception state because
    ''' this class adds no fields.
    ''' </summary>
    Protected Sub New(
        info As SerializationInfo,
        context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

<Serializable>
Public Class ConnectionFailedException
    Inherits DataAdapterException

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, inner As Exception)
        MyBase.New(message, inner)
    End Sub


    Protected Sub New(
        info As SerializationInfo,
        context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

<Serializable>
Public Class ConnectionLostException
    Inherits DataAdapterException

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, inner As Exception)
        MyBase.New(message, inner)
    End Sub


    Public Sub New(
        info As SerializationInfo,
        context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

<Serializable>
Public Class NoActiveWorkbookException
    Inherits DataAdapterException

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, inner As Exception)
        MyBase.New(message, inner)
    End Sub


    Protected Sub New(
        info As SerializationInfo,
        context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

<Serializable>
Public Class WorksheetNotFoundException
    Inherits DataAdapterException

    ''' <summary>
    ''' Set only by the sheet-name constructor or by deserialization.
    ''' </summary>
    Private ReadOnly _sheetName As String


    Public Sub New(message As String, sheetName As String)
        MyBase.New(message)
        _sheetName = sheetName
    End Sub

    ''' <summary>
    ''' This overload leaves _sheetName as Nothing, so SheetName returns Nothing and GetObjectData
    ''' stores Nothing under the SheetName key.
    ''' </summary>
    Public Sub New(message As String, inner As Exception)
        MyBase.New(message, inner)
    End Sub


    Protected Sub New(
        info As SerializationInfo,
        context As StreamingContext)
        MyBase.New(info, context)

        ' The key must match the one written in GetObjectData; SerializationInfo.GetString throws
        ' if the key is absent.
        _sheetName = info.GetString("SheetName")
    End Sub

    Public ReadOnly Property SheetName As String
        Get
            Return _sheetName
        End Get
    End Property

    Public Overrides Sub GetObjectData(
        info As SerializationInfo,
        context As StreamingContext)

        ' The base data is written first so that message, inner exception and stack trace are
        ' serialized alongside the sheet name.
        MyBase.GetObjectData(info, context)

        info.AddValue("SheetName", _sheetName)
    End Sub
End Class

<Serializable>
Public Class RangeNotFoundException
    Inherits DataAdapterException

    Private ReadOnly _rangeName As String


    Public Sub New(message As String, rangeName As String)
        MyBase.New(message)
        _rangeName = rangeName
    End Sub

    ''' <summary>
    ''' As with the sheet exception, RangeName is Nothing when this overload is used.
    ''' </summary>
    Public Sub New(message As String, inner As Exception)
        MyBase.New(message, inner)
    End Sub


    Protected Sub New(
        info As SerializationInfo,
        context As StreamingContext)
        MyBase.New(info, context)

        ' Reads the same key that GetObjectData writes below.
        _rangeName = info.GetString("RangeName")
    End Sub

    Public ReadOnly Property RangeName As String
        Get
            Return _rangeName
        End Get
    End Property

    Public Overrides Sub GetObjectData(
        info As SerializationInfo,
        context As StreamingContext)

        MyBase.GetObjectData(info, context)

        info.AddValue("RangeName", _rangeName)
    End Sub
End Class

<Serializable>
Public Class WorkbookAlreadyOpenedFromDifferentLocationException
    Inherits DataAdapterException

    Private ReadOnly _newWorkbookPath As String
    Private ReadOnly _existingWorkbookPath As String


    ''' <summary>
    ''' Keeps both paths so a handler can report the requested file and the one already open.
    ''' </summary>
    Public Sub New(message As String, newWorkbookPath As String, existingWorkbookPath As String)
        MyBase.New(message)
        _newWorkbookPath = newWorkbookPath
        _existingWorkbookPath = existingWorkbookPath
    End Sub

    ''' <summary>
    ''' Both path properties return Nothing when this overload is used.
    ''' </summary>
    Public Sub New(message As String, inner As Exception)
        MyBase.New(message, inner)
    End Sub


    Protected Sub New(
        info As SerializationInfo,
        context As StreamingContext)
        MyBase.New(info, context)

        ' The two keys are read in the same form in which GetObjectData writes them; renaming one
        ' side breaks deserialization.
        _newWorkbookPath = info.GetString("NewWorkbookPath")
        _existingWorkbookPath = info.GetString("ExistingWorkbookPath")
    End Sub

    Public ReadOnly Property NewWorkbookPath As String
        Get
            Return _newWorkbookPath
        End Get
    End Property

    Public ReadOnly Property ExistingWorkbookPath As String
        Get
            Return _existingWorkbookPath
        End Get
    End Property

    Public Overrides Sub GetObjectData(
        info As SerializationInfo,
        context As StreamingContext)

        MyBase.GetObjectData(info, context)

        info.AddValue("NewWorkbookPath", _newWorkbookPath)
        info.AddValue("ExistingWorkbookPath", _existingWorkbookPath)
    End Sub
End Class

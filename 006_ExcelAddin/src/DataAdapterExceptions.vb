' Defines an exception hierarchy rooted at DataAdapterException, so a caller can catch every
' adapter failure with one handler or pick out a single case. The subclasses that carry context
' (sheet name, range name, or new and existing workbook paths) store it only through their
' message-plus-context constructor. Their message-plus-inner constructor leaves those properties
' Nothing. Every type is Serializable, and its serialization constructor passes straight to
' Exception, so only the base exception state goes through it.
Imports System.Runtime.Serialization

<Serializable()> _
Public Class DataAdapterException
    Inherits Exception


    Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub


    Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub


    ''' <summary>
    ''' Called by the serialization formatter when an exception is rebuilt from a stream.
    ''' </summary>
    Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

<Serializable()> _
Public Class ConnectionFailedException
    Inherits DataAdapterException


    Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub


    Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub


    Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

''' <summary>
''' ListRange.Value throws this when reading cells fails with COM error &amp;H800706BA, keeping the
''' COMException as the inner exception.
''' </summary>
<Serializable()> _
Public Class ConnectionLostException
    Inherits DataAdapterException


    Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub


    Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub


    Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

<Serializable()> _
Public Class WorksheetNotFoundException
    Inherits DataAdapterException

    ''' <summary>
    ''' Set only by the (message, sheetName) constructor; it stays Nothing after the other two
    ''' constructors.
    ''' </summary>
    Private _sheetName As String
    ReadOnly Property SheetName As String
        Get
            Return _sheetName
        End Get
    End Property

    Sub New(ByVal message As String, ByVal sheetName As String)
        MyBase.New(message)
        _sheetName = sheetName
    End Sub


    ''' <summary>
    ''' This overload leaves SheetName as Nothing.
    ''' </summary>
    Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub


    Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

<Serializable()> _
Public Class RangeNotFoundException
    Inherits DataAdapterException

    Private _rangeName As String
    ReadOnly Property RangeName As String
        Get
            Return _rangeName
        End Get
    End Property

    ''' <summary>
    ''' The name is stored as given, with no check for Nothing or empty.
    ''' </summary>
    Sub New(ByVal message As String, ByVal rangeName As String)
        MyBase.New(message)
        _rangeName = rangeName
    End Sub


    Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub


    Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

<Serializable()> _
Public Class WorkbookAlreadyOpenedFromDifferentLocationException
    Inherits DataAdapterException

    Private _newWorkbookPath As String
    ReadOnly Property NewWorkbookPath As String
        Get
            Return _newWorkbookPath
        End Get
    End Property

    Private _existingWorkbookPath As String
    ReadOnly Property ExistingWorkbookPath As String
        Get
            Return _existingWorkbookPath
        End Get
    End Property

    ''' <summary>
    ''' Both paths are stored unchanged, and neither is checked for Nothing.
    ''' </summary>
    Sub New(ByVal message As String, ByVal newWorkbookPath As String, ByVal existingWorkbookPath As String)
        MyBase.New(message)
        _newWorkbookPath = newWorkbookPath
        _existingWorkbookPath = existingWorkbookPath
    End Sub


    Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub


    Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

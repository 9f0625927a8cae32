' Defines the entry objects that Log hands to its TraceSource. LogEntry carries a message, the
' local time of construction and an Indent that Log.TraceData stamps just before writing. Each
' subclass adds one kind of payload, captured once in its constructor: a reflected property
' snapshot, an exception chain, HTML or JSON text, a file or a directory. HeaderEntry adds nothing
' and is told apart only by its type. Constructors that take no message go through the
' parameterless or empty-string base path, so their HasMessage is false.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.IO
Imports System.Net.Configuration

Namespace Global.SolbeLia.Library

    Partial Public Class LogEntry
        Implements INotifyPropertyChanged

#Region "Public Properties"

        ''' <summary>
        ''' Stays 0 until Log.TraceData overwrites it with the current nesting level at write time.
        ''' </summary>
        Public Property Indent As Integer
        Public ReadOnly Property Message As String
            Get
                Return _message
            End Get
        End Property
        ''' <summary>
        ''' False for both Nothing and empty text, so entries built without a message report none.
        ''' </summary>
        Public ReadOnly Property HasMessage As Boolean
            Get
                Return Not String.IsNullOrEmpty(_message)
            End Get
        End Property
        ''' <summary>
        ''' Local time taken in the constructor, not when the entry is written.
        ''' </summary>
        Public ReadOnly Property TimeStamp As DateTime
            Get
                Return _timeStamp
            End Get
        End Property
        ''' <summary>
        ''' Uses the culture that is current at read time, so one entry can render differently if
        ''' the culture changes.
        ''' </summary>
        Public ReadOnly Property CultureTimeStamp As String
            Get
                Return _timeStamp.ToString(CultureInfo.CurrentCulture.DateTimeFormat)
            End Get
        End Property

#End Region

#Region "Private Fields"

        Private ReadOnly _message As String

        Private ReadOnly _timeStamp As DateTime

#End Region

#Region "Public Constructors"

        Public Sub New()
            _message = String.Empty
            _timeStamp = DateTime.Now
        End Sub

        Public Sub New(message As String)
            _message = message
            _timeStamp = DateTime.Now
        End Sub

#End Region

#Region "INotifyPropertyChanged Member"

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' CallerMemberName fills in the calling property's name when none is passed.
        ''' </summary>
        Protected Sub OnPropertyChanged(<CallerMemberName> Optional propertyName As String = "")

            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))

        End Sub

#End Region

    End Class

    ''' <summary>
    ''' One property name and value captured by ObjectMemberEntry.
    ''' </summary>
    Public Class ObjectMember

        Public Property Name As String

        Public Property Value As Object
            Get
                Return _Value
            End Get
            Set(ByVal value As Object)
                _Value = value
            End Set
        End Property
        Private _Value As Object

        ''' <summary>
        ''' False when the property returned Nothing at capture time.
        ''' </summary>
        Public ReadOnly Property HasValue As Boolean
            Get
                Return Me.Value IsNot Nothing
            End Get
        End Property

    End Class

    Public Class ObjectMemberEntry
        Inherits LogEntry

#Region "Public Properties"

        Public ReadOnly Property FullTypeName As String
            Get
                Return _fullTypeName
            End Get
        End Property

        Public ReadOnly Property TypeName As String
            Get
                Return _typeName
            End Get
        End Property

        ''' <summary>
        ''' Filled once in the constructor, and empty for a null object.
        ''' </summary>
        Public ReadOnly Property Properties As IEnumerable(Of ObjectMember)
            Get
                Return _properties
            End Get
        End Property

#End Region

#Region "Private Variables"

        ReadOnly _typeName As String

        ReadOnly _fullTypeName As String

#End Region

#Region "Private Fields"

        Private _properties As New List(Of ObjectMember)

#End Region

#Region "Public Constructors"

        ''' <summary>
        ''' A null object gets marker names and an empty property list, and the message stays empty
        ''' through the implicit base constructor.
        ''' </summary>
        Public Sub New(o As Object)

            If o Is Nothing Then

                _typeName = "Object is null"
                _fullTypeName = "Object is null"

                Return

            End If

            _fullTypeName = o.GetType.FullName
            _typeName = o.GetType.Name

            ' GetMembers with no flags returns public members only, static as well as instance.
            For Each mi As MemberInfo In o.GetType.GetMembers()
                If mi.MemberType <> MemberTypes.Property Then Continue For

                Dim pi As PropertyInfo
                Dim property_val As Object
                Dim property_obj As ObjectMember

                ' Only property members reach this cast, so DirectCast holds.
                pi = DirectCast(mi, PropertyInfo)

                ' Indexers need index arguments to be read, so they are not listed.
                If pi.GetIndexParameters().Length > 0 Then Continue For

                ' The getter runs now, so the entry holds values as of construction, and an
                ' exception from any getter escapes the constructor.
                property_val = pi.GetValue(o)

                property_obj = New ObjectMember

                property_obj.Name = pi.Name
                property_obj.Value = property_val

                _properties.Add(property_obj)
            Next

        End Sub

#End Region

    End Class

    Public Class ExceptionData

        Public Property Type As Type

        ''' <summary>
        ''' Throws if Type is unset; ExceptionEntry always sets it.
        ''' </summary>
        Public ReadOnly Property Name As String
            Get
                Return Type.Name
            End Get
        End Property

        Public ReadOnly Property FullName As String
            Get
                Return Type.FullName
            End Get
        End Property

        Public Property Message As String

        Public Property StackTrace As String

    End Class

    Public Class ExceptionEntry
        Inherits LogEntry

#Region "Public Properties"

        ''' <summary>
        ''' Ordered outermost first, then each InnerException in turn.
        ''' </summary>
        Public ReadOnly Property Exceptions As IEnumerable(Of ExceptionData)
            Get
                Return _exceptions
            End Get
        End Property

#End Region

#Region "Private Variables"

        'determined by the constructor and never needed to be turn off, so ok to read only
        Private ReadOnly _exceptions As New List(Of ExceptionData)

#End Region

#Region "Public Constructor"

        ''' <summary>
        ''' For example, an InvalidOperationException wrapping an IOException yields two items,
        ''' outer first, and a null argument yields none. Only InnerException is followed, so the
        ''' inner exceptions of an AggregateException beyond the first are not listed.
        ''' </summary>
        Public Sub New(ex As Exception)

            Dim e As Exception = ex

            While e IsNot Nothing

                Dim exd As New ExceptionData

                exd.Type = e.GetType
                exd.Message = e.Message
                ' Nothing for an exception that was never thrown.
                exd.StackTrace = e.StackTrace

                _exceptions.Add(exd)

                e = e.InnerException

            End While

        End Sub

#End Region

    End Class

    Public Class HtmlEntry
        Inherits LogEntry

#Region "Public Properties"

        Public ReadOnly Property HTML As String
            Get
                Return _html
            End Get
        End Property

#End Region

#Region "Private Vars"

        Private ReadOnly _html As String

#End Region

#Region "Public Constructors"

        Public Sub New(message As String, html As String)
            MyBase.New(message)

            _html = html
        End Sub

        ''' <summary>
        ''' No message is passed, so the base parameterless constructor leaves it empty.
        ''' </summary>
        Public Sub New(html As String)
            _html = html
        End Sub

#End Region

    End Class

    Public Class JsonEntry
        Inherits LogEntry

#Region "Public Properties"

        Public ReadOnly Property JSON As String
            Get
                Return _json
            End Get
        End Property

#End Region

#Region "Private Vars"

        Private ReadOnly _json As String

#End Region

#Region "Public Constructors"

        Public Sub New(message As String, json As String)
            MyBase.New(message)

            _json = json
        End Sub

        Public Sub New(json As String)
            ' As with HtmlEntry, the message is left empty.
            _json = json
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Adds no data; Log.TraceHeader and Log.TraceMethod use this type to mark heading lines.
    ''' </summary>
    Public Class HeaderEntry
        Inherits LogEntry

#Region "Public Constructors"

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

#End Region

    End Class

#Region "File"
    Public Class FileLogEntry
        Inherits LogEntry

#Region " Private Variable "

        Private _file As FileInfo

#End Region

#Region " Public Constructors "
        Public Sub New(file As FileInfo)
            ' Empty message, so HasMessage is false for this entry.
            MyBase.New(String.Empty)

            _file = file
        End Sub

        Public Sub New(message As String, file As FileInfo)
            MyBase.New(message)

            _file = file
        End Sub


#End Region

#Region " Public Property "
        Public ReadOnly Property File As FileInfo
            Get
                Return _file
            End Get
        End Property

#End Region

    End Class

#End Region

#Region "Directory"
    Public Class DirectoryLogEntry
        Inherits LogEntry

#Region " Private Variable "

        Private _directory As DirectoryInfo

#End Region

#Region " Public Constructors "
        Public Sub New(directory As DirectoryInfo)
            ' Empty message, so HasMessage is false.
            MyBase.New(String.Empty)

            _directory = directory
        End Sub

        Public Sub New(message As String, directory As DirectoryInfo)
            MyBase.New(message)

            _directory = directory
        End Sub


#End Region

#Region " Public Property "
        ''' <summary>
        ''' Returns the DirectoryInfo passed to either constructor.
        ''' </summary>
        Public ReadOnly Property File As DirectoryInfo
            Get
                Return _directory
            End Get
        End Property

#End Region

    End Class


#End Region


End Namespace

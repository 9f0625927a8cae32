' Draws serial numbers from a vault counter named at construction, and defines the exception types
' the number generators share. The vault connection is built once from an XML element and opened
' on each GetNextNumber call. The raw counter value goes through the inherited NumberFormat only
' when it parses as an Integer. Every other exception class here derives from
' NumberGeneratorException, so callers can catch that single type.
Imports SolbeLia.SolidWorks.PdmEnterprise
Imports System.Xml.Linq

Public Class EpdmNumberGenerator
    Inherits NumberGeneratorBase

    Private ReadOnly _connection As VaultConnection
    Private ReadOnly _serialNumberName As String

    ''' <summary>
    ''' serialNumberName picks which vault counter is advanced; connection is the XML description
    ''' handed to VaultConnection.Create.
    ''' </summary>
    Sub New(ByVal serialNumberName As String, ByVal connection As XElement)
        _connection = VaultConnection.Create(connection)
        _serialNumberName = serialNumberName
    End Sub

    Public ReadOnly Property SerialNumberName As String
        Get
            Return _serialNumberName
        End Get
    End Property


    Public Overrides Function GetNextNumber() As String
        _connection.Open()
        Dim value As String = _connection.Vault.GetNextNumber(SerialNumberName)

        If Not NumberFormat Is Nothing Then
            Dim intvalue As Integer = 0
            ' A value that fails TryParse, such as "A-17", is returned unchanged; "17" with a
            ' five-digit format becomes "00017".
            If Integer.TryParse(value, intvalue) Then value = NumberFormat.GetFormattedValue(intvalue)
        End If

        Return value

    End Function

End Class

''' <summary>
''' Root of the generator exception hierarchy; the Serializable attribute lets instances be
''' serialized like standard exceptions.
''' </summary>
<Serializable>
Public Class NumberGeneratorException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.new(message, inner)
    End Sub
End Class

<Serializable>
Public Class InvalidNumberGeneratorFileException
    Inherits NumberGeneratorException

    Public Sub New(ByVal message As String)
        MyBase.new(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.new(message, inner)
    End Sub
End Class

<Serializable>
Public Class CounterElementNotFoundException
    Inherits NumberGeneratorException

    Public Sub New(ByVal message As String)
        MyBase.new(message)
    End Sub
End Class

<Serializable>
Public Class ConnectionFailedException
    Inherits NumberGeneratorException

    Public Sub New(ByVal message As String)
        MyBase.new(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.new(message, inner)
    End Sub
End Class

<Serializable>
Public Class NoFreeNumbersException
    Inherits NumberGeneratorException

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class

<Serializable>
Public Class DataTableException
    Inherits NumberGeneratorException

    Public Sub New(ByVal message As String, inner As Exception)
        MyBase.New(message, inner)
    End Sub
End Class

<Serializable>
Public Class DataTableFullException
    Inherits NumberGeneratorException

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class

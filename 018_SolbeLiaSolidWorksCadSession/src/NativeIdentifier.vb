' Holds an identifier as a byte sequence built from a byte array or from a hex string, compares
' instances by content and renders them as uppercase hex. The hash and the string form are
' computed on first use and cached, which holds because the byte list is only added to in the
' constructors.
Option Explicit On
Option Infer On

Imports System.Text


Namespace SolbeLia.SolidWorks.CadSession
Public Class NativeIdentifier

    Public Sub New(ByVal data As System.Array)
        If data Is Nothing Then Throw New ArgumentNullException
        For Each value As Byte In data
            _data.Add(value)
        Next value
    End Sub

    ''' <summary>
    ''' Reads two hex characters per byte, so the string is expected to have an even length; "0AFF"
    ''' gives bytes 10 and 255, and ToString returns "0AFF" again.
    ''' </summary>
    Public Sub New(ByVal data As String)
        If data Is Nothing Then Throw New ArgumentNullException
        For index As Integer = 0 To data.Length - 1 Step 2
            Dim value As Byte = Byte.Parse(data.Substring(index, 2), Globalization.NumberStyles.HexNumber)
            _data.Add(value)
        Next index
    End Sub

    ''' <summary>
    ''' ToArray returns a copy, so callers cannot change the stored bytes.
    ''' </summary>
    Public ReadOnly Property Data() As Byte()
        Get
            Data = _data.ToArray
        End Get
    End Property

    Public Overrides Function GetHashCode() As Integer
        ' 0 marks "not yet computed", so a hash that comes out 0 is recomputed on each call with
        ' the same result.
        If (_hashCode = 0) Then GenerateHashCode()
        GetHashCode = _hashCode
    End Function

    ''' <summary>
    ''' Accepts NativeIdentifier and its subclasses and matches on length, then byte by byte;
    ''' Nothing and other types return the default False.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj IsNot Nothing AndAlso GetType(NativeIdentifier).IsAssignableFrom(obj.GetType) Then
            Dim identifier As NativeIdentifier = CType(obj, NativeIdentifier)
            Dim dataLength As Integer = _data.Count
            If Not dataLength.Equals(identifier.Data.Count) Then Return False
            For index As Integer = 0 To _data.Count - 1
                If Not _data(index).Equals(identifier.Data(index)) Then Return False
            Next
            Equals = True
        End If
    End Function

    Private _data As New List(Of Byte)
    Private _hashCode As Integer = 0
    Private _stringValue As String = Nothing

    ''' <summary>
    ''' ORs the bytes' hash codes, which for Byte are the values themselves; bytes 10 and 255 give
    ''' 255, and equal contents always give equal hashes.
    ''' </summary>
    Private Sub GenerateHashCode()
        For Each value As Byte In _data
            _hashCode = _hashCode Or value.GetHashCode
        Next value
    End Sub

    Private Sub GenerateStringValue()
        Dim buffer As New StringBuilder
        For Each value As Byte In _data
            buffer.Append(String.Format("{0:X2}", value))
        Next value
        _stringValue = buffer.ToString
    End Sub

    Public Overrides Function ToString() As String
        If _stringValue Is Nothing Then GenerateStringValue()
        ToString = _stringValue
    End Function
End Class
End Namespace

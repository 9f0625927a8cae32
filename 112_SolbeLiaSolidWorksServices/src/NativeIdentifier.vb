' Wraps a byte sequence as an identifier that can be built from raw bytes or from a hex string,
' and compared, hashed and printed by value. Equals compares byte by byte, GetHashCode combines
' the bytes and caches the result, and ToString builds an uppercase hex string once and reuses it.
' The string constructor and ToString use the same two-characters-per-byte format, so the bytes
' {0x0A, 0xFF} print as "0AFF" and parse back to equal bytes.
Imports System.Linq

Public Class NativeIdentifier
    Private _data As New List(Of Byte)
    Private _hashCode As Integer = 0
    Private _stringValue As String = Nothing

    ''' <summary>
    ''' Each element must convert to Byte, or the loop throws.
    ''' </summary>
    Public Sub New(data As Array)
        For Each value As Byte In data
            _data.Add(value)
        Next
    End Sub

    ''' <summary>
    ''' Reads two hex digits per byte, so "0A1B" gives 0x0A, 0x1B. With an odd length the last
    ''' Substring runs past the end and throws.
    ''' </summary>
    Public Sub New(data As String)
        If data Is Nothing Then
            Throw New ArgumentNullException("data")
        End If

        Diagnostics.Debug.Assert(data.Length Mod 2 = 0)

        For i = 0 To data.Length - 1 Step 2
            Dim s = data.Substring(i, 2)
            Dim b = Byte.Parse(s, Globalization.NumberStyles.HexNumber)
            _data.Add(b)
        Next
    End Sub

    Public ReadOnly Property Data As Byte()
        Get
            Return _data.ToArray
        End Get
    End Property

    Public Overrides Function GetHashCode() As Integer
        If _hashCode = 0 Then
            GenerateHashCode()
        End If

        Return _hashCode
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        ' IsAssignableFrom also accepts subclasses of NativeIdentifier.
        If obj IsNot Nothing AndAlso GetType(NativeIdentifier).IsAssignableFrom(obj.GetType()) Then
            Dim other As NativeIdentifier = DirectCast(obj, NativeIdentifier)

            ' A length mismatch returns False before any byte is read.
            If _data.Count.Equals(other.Data.Count) = False Then
                Return False
            End If

            For i = 0 To _data.Count - 1
                If _data(i).Equals(other.Data(i)) = False Then
                    Return False
                End If
            Next

            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Byte.GetHashCode returns the byte value, so {0x01, 0x02} hashes to 1 Or 2 = 3. A result of
    ''' 0, such as for empty or all-zero data, is recomputed on every call.
    ''' </summary>
    Private Sub GenerateHashCode()
        For Each value In _data
            _hashCode = _hashCode Or value.GetHashCode
        Next
    End Sub

    Private Sub GenerateStringValue()
        Dim stringBuilder As New Text.StringBuilder()
        For Each value In _data
            stringBuilder.Append(String.Format("{0:X2}", value))
        Next
        _stringValue = stringBuilder.ToString()
    End Sub

    Public Overrides Function ToString() As String
        If _stringValue Is Nothing Then
            GenerateStringValue()
        End If

        Return _stringValue
    End Function
End Class

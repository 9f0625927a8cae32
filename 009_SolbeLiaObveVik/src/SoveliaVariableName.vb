' Pairs an internal variable name with a display name and converts the pair to and from the text
' form "VariableName|LocalizedName". Identity rests on VariableName alone, because Equals and
' GetHashCode ignore the display name. ToString shows only the display name, while
' ToString(formatProvider) returns the serialized pair.
Imports System.Linq

Namespace SolbeLia.ObveVik
    Public Class SoveliaVariableName

        Public Sub New()
            Me.VariableName = ""
            Me.LocalizedName = ""
        End Sub

        Public Sub New(variableName As String, localizedName As String)
            Me._VariableName = variableName
            Me._LocalizedName = localizedName
        End Sub

        ''' <summary>
        ''' Parsing follows the form Serialize writes: "MASS|Mass" yields the variable "MASS" and
        ''' the display name "Mass". Text without a pipe, such as "MASS", is used for both names,
        ''' and null or empty text gives two empty names.
        ''' </summary>
        Public Sub New(serializedValue As String)
            If String.IsNullOrEmpty(serializedValue) Then
                Me.VariableName = ""
                Me.LocalizedName = ""
                Exit Sub
            End If

            If serializedValue.Contains("|") Then
                Dim parts As String() = serializedValue.Split("|"c)
                Me.VariableName = parts(0)
                Me.LocalizedName = parts(1)
            Else
                Me.VariableName = serializedValue
                Me.LocalizedName = serializedValue
            End If
        End Sub

        Public Property VariableName As String
            Get
                Return _VariableName
            End Get
            Set(value As String)
                _VariableName = value
            End Set
        End Property
        Private _VariableName As String

        Public Property LocalizedName As String
            Get
                Return _LocalizedName
            End Get
            Set(value As String)
                _LocalizedName = value
            End Set
        End Property
        Private _LocalizedName As String

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other As SoveliaVariableName = TryCast(obj, SoveliaVariableName)
            If other Is Nothing Then
                Return False
            End If

            ' Two instances with the same variable name are equal even if their display names
            ' differ.
            Return VariableName = other.VariableName
        End Function

        Public Overrides Function GetHashCode() As Integer
            If VariableName Is Nothing Then
                Return MyBase.GetHashCode()
            Else
                ' Hashing only VariableName keeps instances that share that name, and so compare
                ' equal, on the same hash.
                Return VariableName.GetHashCode()
            End If
        End Function

        Public Function Serialize() As String
            Return VariableName & "|" & LocalizedName
        End Function

        Public Shared Function TryParse(serializedValue As String, ByRef result As SoveliaVariableName) As Boolean
            ' Any exception from the constructor becomes a False result with a null output instead
            ' of propagating to the caller.
            Try
                result = New SoveliaVariableName(serializedValue)
                Return True
            Catch ex As Exception
                result = Nothing
                Return False
            End Try
        End Function

        Public Overloads Function ToString(formatProvider As IFormatProvider) As String
            Return Serialize()
        End Function

        Public Overrides Function ToString() As String
            Return LocalizedName
        End Function
    End Class
End Namespace

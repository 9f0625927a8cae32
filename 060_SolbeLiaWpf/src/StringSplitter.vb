#Region " Imports "

Imports System.Windows
Imports System.Text
Imports System.Linq

#End Region ' Imports


''' <summary>
''' A <see cref="StringSplitter"/> object is responsible for splitting a string.
''' </summary>
Public Class StringSplitter

    Inherits DependencyObject


#Region " Declarations "


    ''' <summary>
    ''' The default separator is ';'. Changing it does not re-split the current Value; it takes
    ''' effect on the next split or concatenate.
    ''' </summary>
    Private _separator As Char = ";".ToCharArray()(0)

    ''' <summary>
    ''' The collection is created with this splitter as owner, so every substring can push its
    ''' changes back here.
    ''' </summary>
    Private _substrings As New SubstringCollection(Me)


    ''' <summary>
    ''' Indicates if Splitter is currently working
    ''' </summary>
    Private _isWorking As Boolean


#End Region ' Declarations


#Region " Properties "

    ''' <summary>
    ''' Specifies the separator.
    ''' </summary>
    Public Property Separator() As Char

        Get
            Return _separator
        End Get
        Set(ByVal value As Char)
            _separator = value
        End Set

    End Property

    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(String), GetType(StringSplitter), New FrameworkPropertyMetadata(String.Empty))
    Public Property Value() As String

        Get
            Return CType(Me.GetValue(ValueProperty), String)
        End Get
        Set(ByVal value As String)
            Me.SetValue(ValueProperty, value)
        End Set

    End Property

    ''' <summary>
    ''' Gets the substring collection.
    ''' </summary>
    Public ReadOnly Property Substrings() As SubstringCollection
        Get
            Return _substrings
        End Get
    End Property


#End Region ' Properties


#Region " Methods "

    ''' <summary>
    ''' Triggers the splitting action only if <see cref="ValueProperty"/> is changed.
    ''' </summary>
    ''' 
    Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)

        ' Dependency properties raise this only on a real change, so assigning the same Value
        ' does not re-split.
        If e.Property Is ValueProperty Then
            Me.Split()
        End If

    End Sub

    ''' <summary>
    ''' Work of splitting the string into substrings
    ''' </summary>
    Friend Sub Split()

        ' we are working
        If Me._isWorking Then Exit Sub
        ' Setting substring values triggers Concatenate, which sets Value and would trigger
        ' Split again; this flag stops that loop.
        Me._isWorking = True

        Try

            ' A null or empty Value clears every existing substring, but the collection keeps
            ' its size.
            If Me.Value Is Nothing OrElse Me.Value.Equals(String.Empty) Then
                For Each substring As Substring In Me.Substrings
                    substring.Value = String.Empty
                Next

            Else

                Dim resultStringArray As String() = Me.Value.Split(New Char() {Me.Separator})
                ' The loop covers the larger of both counts so surplus substrings are cleared;
                ' e.g. "a;b" with four substrings gives a, b, "", "".
                Dim count As Integer = CInt(IIf(resultStringArray.Length > Me.Substrings.Count, resultStringArray.Length, Me.Substrings.Count)) - 1

                For i As Integer = 0 To count
                    If i < resultStringArray.Length Then
                        ' The indexer grows the collection when i is past its end.
                        Me.Substrings(i).Value = resultStringArray(i)
                    Else
                        Me.Substrings(i).Value = String.Empty
                    End If
                Next

            End If

        Catch ex As Exception
            Throw
        Finally
            ' The flag is reset in Finally so an exception does not leave the splitter locked.
            Me._isWorking = False
        End Try

    End Sub

    ''' <summary>
    ''' Set <see cref="StringSplitter.Value"/> by combining all non-empty substrings.
    ''' </summary>
    Friend Sub Concatenate()

        ' we are working
        If Me._isWorking Then Exit Sub
        ' Guards against the Split that the Value assignment below would trigger.
        Me._isWorking = True

        Try

            Dim stringBuilder As New StringBuilder
            Dim separatorCount As Integer = 0

            For Each substring As Substring In Me.Substrings

                ' handles multiple empty substrings, handles substring which
                ' end with the separator since split or begin with the seperator
                If Not String.IsNullOrEmpty(substring.Value) Then
                    ' Separators owed for empty substrings are written only before the next
                    ' non-empty one: "a","","b" gives "a;;b", "","b" gives ";b", and trailing
                    ' empties are dropped, so "a","" gives "a".
                    stringBuilder.Append(Me.Separator, separatorCount)
                    separatorCount = 0
                    stringBuilder.Append(substring.Value)
                End If

                separatorCount += 1
            Next

            Me.Value = stringBuilder.ToString

        Catch ex As Exception
            Throw
        Finally
            Me._isWorking = False
        End Try

    End Sub


#End Region ' Methods

End Class

' Keeps a delimited string and its indexed parts in two-way sync for WPF binding. Setting Value on
' a StringSplitter runs Split, which writes each part into a Substring. Setting a Substring's
' Value runs Concatenate on its owning splitter, which rebuilds Value. Both directions share the
' _isWorking flag, so the write-back that each one triggers is ignored instead of recursing.
' SubstringCollection grows when indexed past its end, so bindings can address parts that do not
' exist yet.
Imports System.ComponentModel
Imports System.Text
Imports System.Collections.ObjectModel
Imports System.Windows

Public Class StringSplitterDictionary
    Inherits Dictionary(Of String, StringSplitter)
End Class

Public Class StringSplitter
    Inherits DependencyObject

    ''' <summary>
    ''' The default of String.Empty means a new splitter starts with no parts filled in.
    ''' </summary>
    Public Shared ReadOnly ValueProperty As DependencyProperty = _
        DependencyProperty.Register("Value", GetType(String), GetType(StringSplitter), New FrameworkPropertyMetadata(String.Empty))

    Private _separator As Char = ";"c
    Public Property Separator() As Char
        Get
            Return _separator
        End Get
        Set(ByVal value As Char)
            _separator = value
        End Set
    End Property

    Public Property Value() As String
        Get
            Return CStr(GetValue(ValueProperty))
        End Get
        Set(ByVal value As String)
            SetValue(ValueProperty, value)
        End Set
    End Property

    Private ReadOnly _substrings As SubstringCollection
    Public ReadOnly Property Substrings() As SubstringCollection
        Get
            Return _substrings
        End Get
    End Property

    Public Sub New()
        _substrings = New SubstringCollection(Me)
    End Sub

    Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        If (e.Property Is ValueProperty) Then
            Split()
        End If
    End Sub

    Private _isWorking As Boolean
    Friend Sub Split()
        ' A call made while the other direction is running returns here, which breaks the feedback
        ' loop between Value and the Substrings.
        If _isWorking Then Return
        _isWorking = True
        Try
            ' An empty Value blanks every existing part but keeps the collection's size.
            If Value Is Nothing OrElse Value.Equals(String.Empty) Then
                For Each ss As Substring In Substrings
                    ss.Value = String.Empty
                Next
                Return
            End If
            Dim items() As String = Value.Split(Separator)
            ' The loop runs to the larger of the part count and the collection size, so extra
            ' parts grow the collection and extra slots are blanked; for example, "a;b" with three
            ' slots gives "a", "b" and "".
            For i As Integer = 0 To CInt(IIf(items.Length > Substrings.Count, items.Length, Substrings.Count)) - 1
                If i < items.Length Then
                    ' Indexing past the end adds Substring objects through the collection's
                    ' indexer.
                    Substrings(i).Value = items(i)
                Else
                    Substrings(i).Value = String.Empty
                End If
            Next

        Catch ex As Exception
            Throw
        Finally
            ' Clearing the flag in Finally keeps a thrown exception from leaving both directions
            ' blocked.
            _isWorking = False
        End Try
    End Sub

    Friend Sub Concatenate()
        If _isWorking Then Return
        _isWorking = True

        Try
            Dim sb As New StringBuilder()
            Dim skipped As Integer = 0
            For Each ss As Substring In Substrings
                If Not String.IsNullOrEmpty(ss.Value) Then
                    ' skipped counts the slots since the last non-empty part, so gaps come back as
                    ' repeated separators and trailing empty slots add nothing; for example, parts
                    ' "", "a", "", "b" and "" give ";a;;b".
                    sb.Append(Separator, skipped)
                    skipped = 0
                    sb.Append(ss.Value)
                End If
                skipped += 1
            Next

            ' Assigning Value triggers Split, which returns at once because _isWorking is still
            ' set.
            Value = sb.ToString()

        Catch ex As Exception
            Throw
        Finally
            _isWorking = False
        End Try
    End Sub

End Class

Public Class SubstringCollection
    Inherits System.Collections.ObjectModel.Collection(Of Substring)

    Private ReadOnly _splitter As StringSplitter
    Friend Sub New(ByVal Splitter As StringSplitter)
        _splitter = Splitter
    End Sub

    Friend ReadOnly Property Splitter() As StringSplitter
        Get
            Return _splitter
        End Get
    End Property

    Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As Substring
        Get
            If index < 0 Then Throw New ArgumentOutOfRangeException("index")
            ' Reading past the end appends Substrings tied to the same splitter up to index, so
            ' index 4 on an empty collection adds five.
            If index >= Count Then
                For i As Integer = Count To index
                    Me.Add(New Substring(_splitter))
                Next
            End If
            Return MyBase.Item(index)
        End Get
    End Property

End Class

Public Class Substring
    Inherits DependencyObject

    Public Shared ReadOnly ValueProperty As DependencyProperty = _
        DependencyProperty.Register("Value", GetType(String), GetType(Substring), New FrameworkPropertyMetadata(Nothing))

    Private ReadOnly _splitter As StringSplitter
    Friend Sub New(ByVal Splitter As StringSplitter)
        _splitter = Splitter
    End Sub

    Friend ReadOnly Property Splitter() As StringSplitter
        Get
            Return _splitter
        End Get
    End Property

    Public Property Value() As String
        Get
            Return CStr(GetValue(ValueProperty))
        End Get
        Set(ByVal value As String)
            SetValue(ValueProperty, value)
        End Set
    End Property

    Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        If e.Property Is ValueProperty Then
            ' Each edit to one part rebuilds the whole joined string on the owning splitter.
            Splitter.Concatenate()
        End If
    End Sub

End Class

' Wraps an IDictionary and exposes it through the same interface while refusing every change. All
' reads (lookups, key tests, counts, copying, enumeration and the Keys and Values collections) are
' forwarded to the wrapped instance, so changes made through another reference to it show up here.
' Add, Clear and Remove are private explicit implementations that throw NotSupportedException, as
' does the indexer setter, and IsReadOnly always reports True. Derived classes reach the wrapped
' instance through the protected Dictionary property.
Imports System.Collections.Generic

Public Class ReadOnlyDictionary(Of T1, T2)
    Implements IDictionary(Of T1, T2)

    ''' <summary>
    ''' Set once in a constructor and never replaced; every read member delegates to it.
    ''' </summary>
    Private ReadOnly _dictionary As IDictionary(Of T1, T2)

    ''' <summary>
    ''' Without an argument it wraps a new empty Dictionary, so Count stays 0 unless a derived class
    ''' fills it through Dictionary.
    ''' </summary>
    Public Sub New()
        _dictionary = New Dictionary(Of T1, T2)
    End Sub
    Public Sub New(dictionary As IDictionary(Of T1, T2))
        ' A null argument fails here rather than at the first read.
        If dictionary Is Nothing Then Throw New ArgumentNullException("dictionary")
        _dictionary = dictionary
    End Sub

    ''' <summary>
    ''' Derived classes get the wrapped instance itself and can still change its contents through
    ''' it.
    ''' </summary>
    Protected ReadOnly Property Dictionary As IDictionary(Of T1, T2)
        Get
            Return _dictionary
        End Get
    End Property

    ''' <summary>
    ''' Private, so it is reachable only through the interface, and callers that cast still get
    ''' NotSupportedException.
    ''' </summary>
    Private Sub Add(
        item As KeyValuePair(Of T1, T2)) _
        Implements ICollection(Of KeyValuePair(Of T1, T2)).Add
        Throw New NotSupportedException("This dictionary is read-only.")
    End Sub
    Private Sub Add(
        key As T1,
        value As T2) _
        Implements IDictionary(Of T1, T2).Add
        Throw New NotSupportedException("This dictionary is read-only.")
    End Sub

    Private Sub Clear() Implements ICollection(Of KeyValuePair(Of T1, T2)).Clear
        Throw New NotSupportedException("This dictionary is read-only.")
    End Sub

    Private Function Remove(
        item As KeyValuePair(Of T1, T2)) _
        As Boolean _
        Implements ICollection(Of KeyValuePair(Of T1, T2)).Remove
        Throw New NotSupportedException("This dictionary is read-only.")
    End Function
    Private Function Remove(Key As T1) As Boolean Implements IDictionary(Of T1, T2).Remove
        Throw New NotSupportedException("This dictionary is read-only.")
    End Function


    ''' <summary>
    ''' The wrapped collection decides the match, which for a key/value pair compares both parts.
    ''' </summary>
    Public Function Contains(
        item As KeyValuePair(Of T1, T2)) _
        As Boolean _
        Implements ICollection(Of KeyValuePair(Of T1, T2)).Contains
        Return _dictionary.Contains(item)
    End Function

    Public Sub CopyTo(
        array() As KeyValuePair(Of T1, T2),
        arrayIndex As Integer) _
        Implements ICollection(Of KeyValuePair(Of T1, T2)).CopyTo
        _dictionary.CopyTo(array, arrayIndex)
    End Sub
    Public ReadOnly Property Count As Integer Implements ICollection(Of KeyValuePair(Of T1, T2)).Count
        Get
            Return _dictionary.Count
        End Get
    End Property
    Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of KeyValuePair(Of T1, T2)).IsReadOnly
        Get
            Return True
        End Get
    End Property
    Public Function TryGetValue(
        key As T1,
        ByRef value As T2) _
        As Boolean _
        Implements IDictionary(Of T1, T2).TryGetValue
        ' value is passed ByRef straight through, so on a miss it holds whatever the wrapped
        ' dictionary assigns; Dictionary assigns the type's default.
        Return _dictionary.TryGetValue(key, value)
    End Function

    Public Function ContainsKey(
        key As T1) _
        As Boolean _
        Implements IDictionary(Of T1, T2).ContainsKey
        Return _dictionary.ContainsKey(key)
    End Function


    Default Public Property Item(
        key As T1) _
        As T2 _
        Implements IDictionary(Of T1, T2).Item
        Get
            ' A missing key is handled by the wrapped indexer; Dictionary throws
            ' KeyNotFoundException.
            Return _dictionary(key)
        End Get
        Set(value As T2)
            ' The setter has to exist because IDictionary.Item is read-write; it only throws.
            Throw New NotSupportedException("This dictionary is read-only.")
        End Set
    End Property
    Public ReadOnly Property Keys As ICollection(Of T1) Implements IDictionary(Of T1, T2).Keys
        Get
            Return _dictionary.Keys
        End Get
    End Property
    Public ReadOnly Property Values As ICollection(Of T2) Implements IDictionary(Of T1, T2).Values
        Get
            Return _dictionary.Values
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator(Of KeyValuePair(Of T1, T2)) Implements IEnumerable(Of KeyValuePair(Of T1, T2)).GetEnumerator
        Return _dictionary.GetEnumerator
    End Function

    ''' <summary>
    ''' Non-generic enumeration hands out the same generic enumerator, which also implements
    ''' IEnumerator.
    ''' </summary>
    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _dictionary.GetEnumerator
    End Function
End Class

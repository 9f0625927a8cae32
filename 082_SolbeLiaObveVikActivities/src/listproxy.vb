''' <summary>
''' Keeps static delegates from Initialize. GetLists returns a new list whose first entry always
''' wraps Nothing. That entry is a blank choice with an empty Id and Name, and it is followed by one
''' ListPresenter for each section the delegate yields.
''' </summary>
Public Class ListProxy

    Public Shared Sub Initialize(getLists As Func(Of IEnumerable(Of ListSection)), getListColumns As Func(Of String, IEnumerable(Of DataColumnSection)))
        _getLists = getLists
        _getListColumns = getListColumns
    End Sub

    Public Shared Function GetLists() As IEnumerable(Of ListPresenter)
        Dim result As New List(Of ListPresenter)

        result.Add(New ListPresenter(Nothing))

        If _getLists IsNot Nothing Then
            For Each list In _getLists()
                result.Add(New ListPresenter(list))
            Next

        End If

        Return result

    End Function

    Private Shared _getLists As Func(Of IEnumerable(Of ListSection))
    Private Shared _getListColumns As Func(Of String, IEnumerable(Of DataColumnSection))

End Class

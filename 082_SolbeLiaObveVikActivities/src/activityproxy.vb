''' <summary>
''' Holds one static delegate, set by Initialize, that supplies activity sections for a given
''' ActivityType, and wraps each returned section in an ActivityPresenter. GetClassifications,
''' GetValidations and GetSubroutines each call GetActivities with their own enum value. Before
''' Initialize is called, or when it is passed Nothing, every getter returns an empty list. Each
''' call invokes the delegate again and builds a fresh list.
''' </summary>
Public Class ActivityProxy

    Public Shared Sub Initialize(getActivities As Func(Of ActivityType, IEnumerable(Of ActivitySection)))
        _getActivities = getActivities
    End Sub
    Public Enum ActivityType
        Classification
        Validation
        Subroutine
    End Enum

    Protected Shared Function GetActivities(whichOnes As ActivityType) As IEnumerable(Of ActivityPresenter)
        Dim result As New List(Of ActivityPresenter)


        If _getActivities IsNot Nothing Then
            For Each activity In _getActivities(whichOnes)
                result.Add(New ActivityPresenter(activity))
            Next

        End If

        Return result

    End Function
    Public Shared Function GetClassifications() As IEnumerable(Of ActivityPresenter)
        Return GetActivities(ActivityType.Classification)
    End Function
    Public Shared Function GetValidations() As IEnumerable(Of ActivityPresenter)
        Return GetActivities(ActivityType.Validation)
    End Function
    Public Shared Function GetSubroutines() As IEnumerable(Of ActivityPresenter)
        Return GetActivities(ActivityType.Subroutine)
    End Function
    Private Shared _getActivities As Func(Of ActivityType, IEnumerable(Of ActivitySection))

End Class

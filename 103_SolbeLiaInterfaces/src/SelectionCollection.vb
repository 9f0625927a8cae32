Imports System.Collections.ObjectModel

''' <summary>
''' The live selections, each of which may also be found or removed by the ISelectionInfo that
''' describes it.
''' </summary>
Public Class SelectionCollection
    Inherits ObservableCollection(Of ISelection)

    Public Overloads Function Contains(ByVal info As ISelectionInfo) As Boolean
        Return FindByInfo(info) IsNot Nothing
    End Function

    ''' <summary>
    ''' Removes the first selection whose Info equals info; False when there is none.
    ''' </summary>
    Public Overloads Function Remove(ByVal info As ISelectionInfo) As Boolean
        Dim selection As ISelection = FindByInfo(info)
        If selection Is Nothing Then
            Return False
        End If

        Return Remove(selection)
    End Function

    Private Function FindByInfo(ByVal info As ISelectionInfo) As ISelection
        If info Is Nothing Then
            Return Nothing
        End If

        Return Me.FirstOrDefault(Function(s) s IsNot Nothing AndAlso info.Equals(s.Info))
    End Function

End Class

Imports System.ComponentModel

''' <summary>
''' Base class for commands, with property change notification
''' </summary>
''' <remarks></remarks>
Public MustInherit Class Command
#Disable Warning BC42022
    Implements INotifyPropertyChanged
#Enable Warning BC42022

    ''' <summary>
    ''' All the types in this assembly that are commands
    ''' </summary>
    Private Shared Iterator Function GetCommandTypes() As IEnumerable(Of Type)
        ' Scans only this assembly; GetTypes throws ReflectionTypeLoadException if any type
        ' fails to load.
        For Each commandType As Type In GetType(Command).Assembly.GetTypes()
            ' Also yields Command itself and abstract subclasses, which cannot be
            ' instantiated.
            If GetType(Command).IsAssignableFrom(commandType) Then
                Yield commandType
            End If
        Next
    End Function

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

End Class

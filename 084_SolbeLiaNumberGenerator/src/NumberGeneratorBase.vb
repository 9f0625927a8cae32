' Shared base for number generators: subclasses supply GetNextNumber, and the base holds the
' optional NumberFormat they apply. It also offers a default batch method that calls GetNextNumber
' once per requested number.
Imports SolbeLia.Interfaces.Cad

Public MustInherit Class NumberGeneratorBase
    Implements System.ComponentModel.INotifyPropertyChanged, INumberGenerator

    Private _NumberFormat As NumberFormat
    Public Property NumberFormat As NumberFormat
        Get
            Return _NumberFormat
        End Get
        Set(value As NumberFormat)
            _NumberFormat = value
        End Set
    End Property

    Public MustOverride Function GetNextNumber() As String Implements INumberGenerator.GetNextNumber

    Private ReadOnly _currentValue As String
    Public ReadOnly Property CurrentValue As String Implements INumberGenerator.CurrentValue
        Get
            Return _currentValue
        End Get
    End Property

    Protected Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' The iterator is lazy, so no number is drawn until enumeration starts, and a count of 0 or
    ''' less yields nothing. Enumerating the result twice draws a fresh set of numbers.
    ''' </summary>
    Public Overridable Iterator Function GetNumbers(count As Integer) As IEnumerable(Of String) Implements INumberGenerator.GetNumbers
        For i = 1 To count
            Yield GetNextNumber()
        Next
    End Function

End Class

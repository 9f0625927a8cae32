' Wraps one ExpressionPart as the binding source for the inline boxes ExpressionViewHelper builds.
' Their bindings read Part.Name or Part.Separator through it, and replacing Part raises
' PropertyChanged so those bindings refresh.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Public Class ExpressionPartDataContext
    Implements INotifyPropertyChanged

    Public Sub New(p As ExpressionPart)
        _part = p
    End Sub

    Private _part As ExpressionPart
    Public Property Part As ExpressionPart
        Get
            Return _part
        End Get
        Set(value As ExpressionPart)
            _part = value
            OnPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' CallerMemberName fills in "Part" when this is called from the setter, which is the path the
    ''' bindings listen on.
    ''' </summary>
    Private Sub OnPropertyChanged(<CallerMemberName> Optional propertyName As String = "")
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
End Class

' Keeps a list of candidate types produced by a supplied function and tracks the selected one,
' raising PropertyChanged for Items, SelectedType and SelectedTypeName. CreateTypes must run
' before Items holds anything; it rebuilds the list and then selects by name. Each selection
' change also invokes the supplied change callback.
Imports System.ComponentModel

Namespace SolbeLia.ObveVik
  Public Class SelectedTypeProperty
    Implements INotifyPropertyChanged

    Private _userMadeChanges As Action
    Private _getValues As Func(Of IEnumerable(Of Type))
    Public Sub New(ByVal userMadeChanges As Action, getValues As Func(Of IEnumerable(Of Type)))
      _userMadeChanges = userMadeChanges
      _getValues = getValues
    End Sub
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    Private _selectedType As Type
    Public Property SelectedType As Type
      Get
        Return _selectedType
      End Get
      Set(ByVal value As Type)
        _selectedType = value
        ' Runs on every assignment, including the one made by CreateTypes, so loading an initial
        ' selection also reports a change.
        _userMadeChanges.Invoke()
        OnPropertyChanged()
        OnPropertyChanged(NameOf(SelectedTypeName))
      End Set
    End Property

    Private _items As List(Of Type)
    Public Sub CreateTypes(currentRef As String)
      _items = New List(Of Type)
      For Each t In _getValues.Invoke
        _items.Add(t)
      Next
      OnPropertyChanged(NameOf(Items))
      ' Matches on Type.Name only and takes the first hit. With no match, SelectedType becomes
      ' Nothing and SelectedTypeName returns an empty string.
      SelectedType = _items.Where(Function(i) i.Name = currentRef).FirstOrDefault
    End Sub

    Public ReadOnly Property SelectedTypeName As String
      Get
        If _selectedType Is Nothing Then Return String.Empty
        Return _selectedType.Name
      End Get
    End Property

    ''' <summary>
    ''' CallerMemberName fills in the name, so the argument-less call in the SelectedType setter
    ''' raises the event for SelectedType.
    ''' </summary>
    Private Sub OnPropertyChanged(<System.Runtime.CompilerServices.CallerMemberName> Optional ByVal propertyName As String = "")
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public ReadOnly Property Items As IEnumerable(Of Type)
      Get
        Return _items
      End Get
    End Property

  End Class

End Namespace

' Base for entries in a section picker: it holds a fixed header, raises property-change
' notifications and exposes the shared None and CreateNew entries.
Imports System.ComponentModel

Public Class SelectedSectionItem
  Implements INotifyPropertyChanged

  Private _header As String

  Protected Sub New(header As String)
    _header = header
  End Sub

  ''' <summary>
  ''' Both are built when this class's shared fields initialize, which runs the derived constructors
  ''' and their header translation.
  ''' </summary>
  Public Shared ReadOnly None As NoneSection = New NoneSection()
  Public Shared ReadOnly CreateNew As CreateNewSection = New CreateNewSection()

  Public Overridable ReadOnly Property Header As String
    Get
      Return _header
    End Get
  End Property

#Region "INotifyPropertyChanged Implementation"
  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
  Protected Sub OnPropertyChanged(e As PropertyChangedEventArgs)
    RaiseEvent PropertyChanged(Me, e)
  End Sub
#End Region

End Class

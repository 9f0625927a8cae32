' Wraps a profile section as a selectable entry. The non-generic class stores the section and
' shows its Id. The generic class adds a typed Section view, an optional service container and an
' optional header function.
Imports System.ComponentModel
Imports SolbeLia.ObveVik

Public Class SelectedSection
  Inherits SelectedSectionItem

  Private _section As ProfileSection

  Friend Sub New(section As ProfileSection)
    ' The base header is set from ToString, but Header is overridden to return the Id, so that
    ' stored text never shows through Header. A Nothing section raises NullReferenceException
    ' here.
    MyBase.New(section.ToString())
    _section = section
  End Sub

  Public ReadOnly Property Section As ProfileSection
    Get
      Return _section
    End Get
  End Property

  Public Overrides ReadOnly Property Header As String
    Get
      Return _section.Id
    End Get
  End Property

  ''' <summary>
  ''' Call after the section's displayed value changes, so that bound views re-read Header.
  ''' </summary>
  Public Sub Refresh()
    OnPropertyChanged(New PropertyChangedEventArgs("Header"))
  End Sub

End Class

Public Class SelectedSection(Of T As ProfileSection)
  Inherits SelectedSection

  Private ReadOnly _serviceContainer As Interfaces.Application.IServiceContainer
  Private ReadOnly _getHeader As Func(Of T, String)

  ''' <summary>
  ''' Leaves the service container Nothing. A section that is not a T is accepted here, but it makes
  ''' the typed Section getter throw InvalidCastException.
  ''' </summary>
  Public Sub New(section As ProfileSection)
    MyBase.New(section)
  End Sub

  Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer, section As T)
    MyBase.New(section)
    _serviceContainer = serviceContainer
  End Sub

  ''' <summary>
  ''' The entry's header is what getHeader gives for the section.
  ''' </summary>
  Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer, section As T, getHeader As Func(Of T, String))
    Me.New(serviceContainer, section)
    _getHeader = getHeader
  End Sub

  Public ReadOnly Property ServiceContainer As Interfaces.Application.IServiceContainer
    Get
      Return _serviceContainer
    End Get
  End Property

  Public Overrides ReadOnly Property Header As String
    Get
      If _getHeader Is Nothing Then Return MyBase.Header
      Return _getHeader(Section)
    End Get
  End Property

  Public Shadows ReadOnly Property Section As T
    Get
      Return DirectCast(MyBase.Section, T)
    End Get
  End Property
End Class

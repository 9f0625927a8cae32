' Holds one custom property row for the profile wizard: its name, an editable display header, the
' chosen value type from a list of type choices, the sample values seen, which document kinds
' contain it, and whether it will be included. Every settable property raises PropertyChanged only
' when the new value differs, so a bound view refreshes without redundant notifications.
Imports System.ComponentModel
Imports System.Collections.Generic
Imports SolbeLia.Library
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.ObveVik
Public Class CustomPropertyPresenter
    Inherits PresenterBase
    Private _propertyTypes As List(Of PropertyTypePresenter)
    Private _propertyType As PropertyTypePresenter     '= String, Integer etc.
    Private _propertyName As String                   '= name of the custom property
    Private _header As String                         '= descriptive name suggested by profile wizard

    #Region "Constructor"
    ''' <summary>
    ''' The type list must hold at least one entry, because First throws on an empty list, and the
    ''' first entry becomes the default type. The header starts equal to the property name and the
    ''' row starts selected, so every found property is included unless the user clears it.
    ''' </summary>
    Friend Sub New(ByVal serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer,
                   ByVal name As String,
                   ByVal propertyTypes As List(Of PropertyTypePresenter))
        MyBase.New(serviceContainer)
        _propertyName = name
        _header = name
        _propertyTypes = propertyTypes
        _propertyType = _propertyTypes.First
        _isSelected = True
    End Sub
    #End Region

    #Region "Properties"
    ''' <summary>
    ''' Returns the same list the constructor received, so rows built from one list offer identical
    ''' choices.
    ''' </summary>
    Public ReadOnly Property PropertyTypes As List(Of PropertyTypePresenter)
        Get
            Return _propertyTypes
        End Get
    End Property

    Public Property PropertyType As PropertyTypePresenter
        Get
            Return _propertyType
        End Get
        Set(ByVal value As PropertyTypePresenter)
            ' Compared by reference, so only choosing a different entry object counts as a change.
            If _propertyType IsNot value Then
                _propertyType = value
                OnPropertyChanged(New PropertyChangedEventArgs("PropertyType"))
            End If
        End Set
    End Property

    Public Property PropertyName As String
        Get
            Return _propertyName
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so switching
            ' between them raises no notification.
            If _propertyName <> value Then
                _propertyName = value
                OnPropertyChanged(New PropertyChangedEventArgs("PropertyName"))
            End If
        End Set
    End Property

    Public Property Header As String
        Get
            Return _header
        End Get
        Set(ByVal value As String)
            If _header <> value Then
                _header = value
                OnPropertyChanged(New PropertyChangedEventArgs("Header"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Callers add to this list directly, and doing so raises no change notification.
    ''' </summary>
    Private _values As New List(Of String)
    Public ReadOnly Property Values As List(Of String)
        Get
            Return _values
        End Get
    End Property

    Private _parts As Boolean 'True if property exists in one or more parts
    Public Property Parts As Boolean
        Get
            Return _parts
        End Get
        Set(ByVal value As Boolean)
            If _parts <> value Then
                _parts = value
                OnPropertyChanged(New PropertyChangedEventArgs("Parts"))
            End If
        End Set
    End Property

    Private _assemblies As Boolean 'True if property exists in one or more assemblies
    Public Property Assemblies As Boolean
        Get
            Return _assemblies
        End Get
        Set(ByVal value As Boolean)
            If _assemblies <> value Then
                _assemblies = value
                OnPropertyChanged(New PropertyChangedEventArgs("Assemblies"))
            End If
        End Set
    End Property

    Private _drawings As Boolean 'True if property exists in one or more drawings
    Public Property Drawings As Boolean
        Get
            Return _drawings
        End Get
        Set(ByVal value As Boolean)
            If _drawings <> value Then
                _drawings = value
                OnPropertyChanged(New PropertyChangedEventArgs("Drawings"))
            End If
        End Set
    End Property

    Private _isSelected As Boolean '= True if property is to be added to profile
    Public Property IsSelected As Boolean
        Get
            Return _isSelected
        End Get
        Set(ByVal value As Boolean)
            If _isSelected <> value Then
                _isSelected = value
                OnPropertyChanged(New PropertyChangedEventArgs("IsSelected"))
            End If
        End Set
    End Property
    #End Region

End Class
End Namespace

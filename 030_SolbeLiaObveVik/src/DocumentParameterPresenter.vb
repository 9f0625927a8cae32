' Holds one named document parameter for display and editing: its path, read-only and
' project-specific flags, a contradiction flag and its current value, with change notifications
' for bound views. Value has two write routes. The public setter raises both PropertyChanged and
' ValueChanged, while the Friend UpdateValue raises only PropertyChanged, so code inside the
' assembly can refresh the shown value without invoking ValueChanged handlers.
Imports System.ComponentModel
Imports SolbeLia.Library
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Interfaces.ObveVik.CopyMode

Public Class DocumentParameterPresenter
    Inherits PresenterBase
    Implements IDocumentParameterPresenter

#Region " Fields "

    Private _isProjectSpecific As Boolean
    Private _path As String
    Private _name As String
    Private _isContradictory As Boolean
    Private _isReadOnly As Boolean
    Private _value As Object

#End Region

#Region " Constructor "

    Friend Sub New(ByVal name As String, path As String, ByVal isReadOnly As Boolean, ByVal isProjectSpecific As Boolean)
        _name = name
        _path = path
        _isReadOnly = isReadOnly
        _isProjectSpecific = isProjectSpecific
    End Sub

#End Region

#Region " Properties "

    Public ReadOnly Property IsProjectSpecific As Boolean
        Get
            Return _isProjectSpecific
        End Get
    End Property

    Public ReadOnly Property ParameterPath As String Implements IDocumentParameterPresenter.ParameterPath
        Get
            Return _path
        End Get
    End Property

    Public ReadOnly Property Name As String Implements IDocumentParameterPresenter.Name
        Get
            Return _name
        End Get
    End Property

    ''' <summary>
    ''' The interface sees this flag as read-only; the public IsContradictory below is the writable
    ''' form over the same field.
    ''' </summary>
    Private ReadOnly Property IDocumentParameterPresenter_IsContradictory As Boolean Implements IDocumentParameterPresenter.IsContradictory
        Get
            Return _isContradictory
        End Get
    End Property

    Public Property IsContradictory() As Boolean
        Get
            Return _isContradictory
        End Get
        Set(ByVal value As Boolean)
            ' Notifies only on an actual change, so setting the same flag again raises nothing.
            If (_isContradictory <> value) Then
                _isContradictory = value
                OnPropertyChanged(New PropertyChangedEventArgs("IsContradictory"))
            End If
        End Set
    End Property


#Region " ReadOnly "

    Public ReadOnly Property IsReadOnly As Boolean Implements IDocumentParameterPresenter.IsReadOnly
        Get
            Return _isReadOnly
        End Get
    End Property

#End Region

#Region " Value "

    Public Property Value() As Object Implements IDocumentParameterPresenter.Value
        Get
            Return _value
        End Get
        Set(value As Object)
            ' This is the shared Object.Equals, which treats two Nothing values as equal and
            ' compares boxed values by type and value, so replacing Integer 5 with Double 5.0
            ' counts as a change.
            If Not Equals(_value, value) Then
                _value = value
                OnPropertyChanged(New PropertyChangedEventArgs("Value"))
                OnValueChanged(EventArgs.Empty)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Uses the same comparison as the setter but skips ValueChanged, so its handlers are not
    ''' invoked for this update.
    ''' </summary>
    Friend Sub UpdateValue(value As Object)
        If Not Equals(_value, value) Then
            _value = value
            OnPropertyChanged(New PropertyChangedEventArgs("Value"))
        End If
    End Sub

#End Region

#End Region

#Region " Events "

#Region " Value "

    Public Event ValueChanged As EventHandler(Of EventArgs)

#End Region

#End Region

#Region " Function - OnValueChanged "

    Protected Sub OnValueChanged(ByVal e As EventArgs)
        RaiseEvent ValueChanged(Me, e)
    End Sub

#End Region

End Class

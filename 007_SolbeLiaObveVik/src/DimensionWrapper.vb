' Presenter holding a Path and Value pair of strings, each raising PropertyChanged only when its
' value actually changes. ToString joins them as "path = value", e.g. Path "Width" and Value "20"
' give "Width = 20".
Imports SolbeLia.Library.Xml
Imports System.Windows.Markup
Imports SolbeLia.Library.Xml.Deserialization

Namespace SolbeLia.ObveVik
    Public Class DimensionWrapper
        Inherits PresenterBase

#Region "Path"
        Private _path As String
        Public Property Path As String
            Get
                Return _path
            End Get
            Set(value As String)
                ' VB string = treats Nothing and an empty string as equal, so switching between
                ' them raises no notification.
                If _path = value Then Return

                _path = value

                OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(Path)))
            End Set
        End Property

#End Region

#Region "Value"
        Private _value As String
        Public Property Value As String
            Get
                Return _value
            End Get
            Set(value As String)
                If _value = value Then Return

                _value = value

                OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(Value)))
            End Set
        End Property
#End Region

        Public Overrides Function ToString() As String
            ' A Nothing part concatenates as empty, so a missing path gives " = 20".
            Return _path & " = " & _value
        End Function
    End Class
End Namespace

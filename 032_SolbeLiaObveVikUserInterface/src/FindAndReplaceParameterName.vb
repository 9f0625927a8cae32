' Holds a name and an id as string dependency properties so both can be bound and raise change
' notification, plus a plain Path field that takes no part in either.
Imports System.Windows

Public Class FindAndReplaceParameterName
    Inherits DependencyObject

    Public Path As String

    ''' <summary>
    ''' Registered without metadata, so an unset Name reads back as Nothing.
    ''' </summary>
    Public Shared ReadOnly NameProperty As DependencyProperty = DependencyProperty.Register("Name", GetType(String), GetType(FindAndReplaceParameterName))
    Public Property Name() As String
        Get
            Return CStr(GetValue(NameProperty))
        End Get
        Set(ByVal value As String)
            SetValue(NameProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IdProperty As DependencyProperty = DependencyProperty.Register("Id", GetType(String), GetType(FindAndReplaceParameterName))
    Public Property Id() As String
        Get
            Return CStr(GetValue(IdProperty))
        End Get
        Set(ByVal value As String)
            SetValue(IdProperty, value)
        End Set
    End Property
End Class

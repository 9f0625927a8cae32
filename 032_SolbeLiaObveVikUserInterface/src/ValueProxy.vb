' Wraps one Parameter in a dependency property, so it can serve as a binding source or target with
' change notification. Value starts as Nothing, and the class adds no logic of its own.
#Region " Imports "

Imports System.Windows

Imports SolbeLia.Interfaces
Imports SolbeLia.Cad

#End Region

Public Class ValueProxy
    Inherits DependencyObject

#Region " Properties "

    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register( _
                                                                 "Value", GetType(Parameter), GetType(ValueProxy), _
                                                                 New FrameworkPropertyMetadata(Nothing))
    Public Property Value() As Parameter
        Get
            Return DirectCast(Me.GetValue(ValueProperty), Parameter)
        End Get
        Set(ByVal Value As Parameter)
            ' Inside this setter, Value names the parameter, not the property, because Visual
            ' Basic lets the parameter shadow it.
            Me.SetValue(ValueProperty, Value)
        End Set
    End Property

#End Region

End Class

' Binds a StringSplitter to an XAttribute in both directions, so changes to the attribute's value
' are copied into Value and changes to Value are written back to the attribute.
Imports System.Xml.Linq

Public Class XAttributeValueSplitter
    Inherits StringSplitter

    Public Sub New(ByVal attribute As XAttribute)
        _valueAttribute = attribute
        ' Value is set after _valueAttribute, so the write-back in OnPropertyChanged finds the
        ' attribute already assigned.
        Value = attribute.Value
    End Sub

    Private WithEvents _valueAttribute As XAttribute
    Private Sub _valueAttribute_Changed(ByVal sender As Object, ByVal e As System.Xml.Linq.XObjectChangeEventArgs) Handles _valueAttribute.Changed
        If e.ObjectChange = XObjectChange.Value Then
            Value = _valueAttribute.Value
        End If
    End Sub

    Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        If e.Property Is ValueProperty Then
            _valueAttribute.Value = Value
        End If
    End Sub
End Class

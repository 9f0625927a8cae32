' Keeps a StringSplitter and an XAttribute in step: the attribute's text is copied into Value, and
' every Value change is written back to the attribute. The echo this causes stops because setting
' Value to an equal string raises no property change.
#Region " Imports "

Imports System.Windows
Imports System.Xml.Linq

#End Region ' Imports


''' <summary>
''' Implements string splitter for xml attribute value.
''' </summary>
Public Class XAttributeValueSplitter

    Inherits StringSplitter


#Region " Declarations "

    Private WithEvents _valueAttribute As XAttribute

#End Region ' Declarations


#Region " Construction "

    ''' <summary>
    ''' The field is set before Value so that the write-back in OnPropertyChanged has an attribute
    ''' to write to.
    ''' </summary>
    Public Sub New(ByVal attribute As XAttribute)
        Me._valueAttribute = attribute
        Me.Value = attribute.Value
    End Sub

#End Region ' Construction


#Region " Methods "

    Private Sub _valueAttribute_Changed(ByVal sender As Object, ByVal e As System.Xml.Linq.XObjectChangeEventArgs) Handles _valueAttribute.Changed
        If e.ObjectChange = XObjectChange.Value Then
            Me.Value = Me._valueAttribute.Value
        End If
    End Sub

    Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)

        If e.Property Is StringSplitter.ValueProperty Then
            Me._valueAttribute.Value = Me.Value
        End If

    End Sub


#End Region ' Methods

End Class

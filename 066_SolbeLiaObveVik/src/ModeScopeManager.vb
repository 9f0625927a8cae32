' Pairs an XML source element, fixed at construction, with a mode name that can be set at any
' time; it only stores both values and never reads the element.
Imports System.Xml.Linq

Public Class ModeScopeManager

    Public Sub New(sourceElement As XElement)
        Me._sourceElement = sourceElement
    End Sub

    Private _sourceElement As XElement
    Public ReadOnly Property SourceElement As XElement
        Get
            Return _sourceElement
        End Get
    End Property

    Private _modeName As String
    Public Property ModeName As String
        Get
            Return _modeName
        End Get
        Set(value As String)
            _modeName = value
        End Set
    End Property

End Class

' Condition on a single numeric state id, read from and written to a cw:EpdmState element that
' carries a StateId attribute.
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class EpdmState
    Inherits EpdmCondition

    Public Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Public Overrides Function ToXml() As XElement
        ' Builds a new element from the current StateId instead of returning the stored source
        ' element.
        Return <cw:EpdmState StateId=<%= Me.StateId %>/>
    End Function

    Public Shared Function Parse(ByVal e As XElement) As EpdmState
        Dim temp As Integer
        ' The TryParse result is ignored, so a missing or non-numeric StateId leaves temp at 0.
        Integer.TryParse(e.@StateId, temp)
        Return New EpdmState(e) With {.StateId = temp}
    End Function

    Private _StateId As Integer

    Public Property StateId() As Integer
        Get
            Return _StateId
        End Get
        Set(ByVal value As Integer)
            _StateId = value
        End Set
    End Property
End Class
End Namespace

' Condition holding a list of transition ids. The constructor reads the TransitionId of each
' cw:Transition child into that list, and ToXml writes the list back as child elements in the same
' order.
Imports System.Collections.Generic
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class EpdmTransition
    Inherits EpdmCondition

    Private _ids As New List(Of Integer)

    Public Sub New(ByVal e As XElement)
        MyBase.New(e)
        ' A Nothing element leaves the list empty.
        If e Is Nothing Then
            Exit Sub
        End If
        ' CInt throws for a non-numeric TransitionId, whereas EpdmState.Parse falls back to 0.
        For Each c In e.<cw:Transition>
            _ids.Add(CInt(c.@TransitionId))
        Next
    End Sub

    Public Shared Function Parse(ByVal e As XElement) As EpdmTransition
        Return New EpdmTransition(e)
    End Function

    Public Property TransitionIds() As IEnumerable(Of Integer)
        Get
            Return _ids
        End Get
        Set(ByVal value As IEnumerable(Of Integer))
            ' Copying first means that assigning the getter's own list does not clear it before it
            ' is read.
            Dim copy As New List(Of Integer)(value)
            _ids.Clear()
            _ids.AddRange(copy)
        End Set
    End Property

    Public Overrides Function ToXml() As XElement
        Dim root As XElement = <cw:EpdmTransition/>
        For Each id As Integer In _ids
            root.Add(<cw:Transition TransitionId=<%= id %>/>)
        Next
        Return root
    End Function
End Class
End Namespace

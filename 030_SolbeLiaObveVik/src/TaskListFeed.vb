' Feed carrying an XML element of task lists that is appended as a child of the base feed's XML.
Imports SolbeLia.Library
Imports SolbeLia.Interfaces.Application

Public Class TaskListFeed
    Inherits FeedBase

    Private _taskLists As XElement

    Public Sub New(message As String, source As Object, taskLists As XElement)
        MyBase.New(message, source)
        _taskLists = taskLists
    End Sub

    Public Overrides Function ToXml() As System.Xml.Linq.XElement
        Dim element As XElement = MyBase.ToXml
        element.Add(_taskLists)
        Return element
    End Function

End Class

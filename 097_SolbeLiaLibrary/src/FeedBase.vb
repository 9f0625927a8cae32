Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Xml.Linq

''' <summary>
''' An individual information item that originates
''' from a task or worker and is sent 
''' to a queue and its subscribers.
''' </summary>
Public Class FeedBase
    Implements Interfaces.Application.IFeed

    ' fields
    Private ReadOnly _message As String

    Private ReadOnly _source As Object

    ''' <summary>
    ''' Default for the two-argument constructor; the three-argument one overwrites it.
    ''' </summary>
    Private ReadOnly _level As TraceLevel = TraceLevel.Info

    ' constructors
    Public Sub New(message As String,
                   source As Object)

        Me._message = message
        Me._source = source

    End Sub

    Public Sub New(message As String,
                   source As Object,
                   level As TraceLevel)

        Me._message = message
        Me._source = source
        Me._level = level

    End Sub

    ' properties
    Public ReadOnly Property Message As String Implements Interfaces.Application.IFeed.Message
        Get
            Return Me._message
        End Get
    End Property

    ''' <summary>
    ''' Containerizes either the worker or task
    ''' with which the feed is associated.
    ''' </summary>
    Public ReadOnly Property Source As Object Implements Interfaces.Application.IFeed.Source
        Get
            Return Me._source
        End Get
    End Property

    <Description("Describes the severity of the feed.")>
    Public ReadOnly Property Level As TraceLevel Implements Interfaces.Application.IFeed.Level
        Get
            Return Me._level
        End Get
    End Property

    'methods 
    Public Overridable Function ToXml() As XElement Implements Interfaces.Application.IFeed.ToXml

        ' Named after the runtime type, so each subclass gets its own element name, for
        ' example TaskListWorkerFeed.
        Dim element As XElement = New XElement(Me.GetType().Name)

        ' A Nothing message yields an empty Message element, since LINQ to XML ignores null
        ' content.
        element.Add(New XElement("Message",
                                 Me._message))

        ' Source is optional and written only as its ToString text.
        If Me._source IsNot Nothing Then

            element.Add(New XElement("Source",
                                     Me._source.ToString()))
        End If

        Return element

    End Function

    ''' <summary>
    ''' Returns only the message, so interpolating a feed into a string shows just its text.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me._message
    End Function

End Class

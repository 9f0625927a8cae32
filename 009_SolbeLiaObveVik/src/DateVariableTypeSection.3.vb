' Defines the date variable type, which stores a Format string and produces default date text by
' handing that format to a DateValueProvider. Both provider methods read Format at call time, so a
' changed format applies to the next call.
Imports System.ComponentModel

Namespace SolbeLia.ObveVik
<CanBeCreatedByUser(False)>
<CanBeDeletedByUser(False)>
Public Class DateVariableTypeSection
    Inherits VariableTypeSection
    Implements IDateDefaultValueProvider

    Public Sub New(ByVal parent As VariableSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
    End Sub

    <Category("Behavior")>
    <IsEditableProperty>
    Public Property Format As String
        Get
            Return Me.[Property]("Format").Value
        End Get
        Set(value As String)
            Me.[Property]("Format").Value = value
        End Set
    End Property

    ''' <summary>
    ''' A new DateValueProvider is built on each call, so no formatting state is kept between calls.
    ''' </summary>
    Public Function GetTodayDate() As String Implements IDateDefaultValueProvider.GetTodayDate
        Return New DateValueProvider(Me.Format).GetTodayDate()
    End Function

    Public Function GetDate(ByVal d As DateTime) As String Implements IDateDefaultValueProvider.GetDate
        Return New DateValueProvider(Me.Format).GetDate(d)
    End Function

    ''' <summary>
    ''' The element is named var:DateTime and starts with an empty Format attribute beside a fresh
    ''' GUID Id.
    ''' </summary>
    Protected Overrides Function CreateElement() As XElement
        Dim e =
<var:DateTime Id=<%= Guid.NewGuid.ToString %> Format=""
    xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">
</var:DateTime>
        Return e
    End Function

End Class

End Namespace

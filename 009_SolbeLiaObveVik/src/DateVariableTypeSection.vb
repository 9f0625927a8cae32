Imports System
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik
    ''' <summary>
    ''' Class DateVariableTypeSection.
    ''' </summary>
    <CanBeDeletedByUser(False)>
    <CanBeCreatedByUser(False)>
    Public Class DateVariableTypeSection
        Inherits VariableTypeSection
        Implements IDateDefaultValueProvider


        ''' <summary>
        ''' Initializes a new instance of the <see cref="DateVariableTypeSection" /> class.
        ''' </summary>
        ''' <param name="parent">The parent.</param>
        ''' <param name="serializedSection">The serialized section.</param>
        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="DateVariableTypeSection" /> class.
        ''' </summary>
        ''' <param name="e">The e.</param>
        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="DateVariableTypeSection" /> class.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The format used to display the date
        ''' </summary>
        ''' <value>a date format string</value>
        <PropertyCategory("Behavior"), IsEditableProperty()> _
        Public Property Format() As String
            Get
                Return [Property]("Format").Value
            End Get
            Set(ByVal value As String)
                [Property]("Format").Value = value
            End Set
        End Property

        ''' <summary>
        ''' Gets the value of today's date.
        ''' </summary>
        ''' <returns>System.String.</returns>
        Public Function GetTodayDate() As String Implements IDateDefaultValueProvider.GetTodayDate
            ' A new DateValueProvider is built from the current Format on every call and none is
            ' kept. A change to Format therefore applies on the next call.
            Dim valueProvider = New DateValueProvider(Me.Format)
            Return valueProvider.GetTodayDate()
        End Function

        ''' <summary>
        ''' Same pattern as GetTodayDate: the given date is formatted with whatever Format holds at
        ''' the time of the call.
        ''' </summary>
        Public Overloads Function GetDate(d As Date) As String Implements IDateDefaultValueProvider.GetDate
            Dim valueProvider = New DateValueProvider(Me.Format)
            Return valueProvider.GetDate(d)
        End Function

        ''' <summary>
        ''' Creates the element.
        ''' </summary>
        ''' <returns>XElement.</returns>
        Protected Overrides Function CreateElement() As XElement
            ' The Format attribute is written but left empty, and each new element gets a fresh
            ' GUID Id.
            Return <var:DateTime Id=<%= Guid.NewGuid.ToString %> Format="" xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"/>
        End Function

    End Class
End Namespace

' Variable type that produces the next number of a sequence from a referenced number generator.
' GetNextNumber lazily builds a NumberSequenceValueProvider from the generator's Id and the parent
' VariableSection, then caches it. Setting NumberGenerator drops that cache, so the next call
' rebuilds the provider against the new generator. The section must have a parent before numbers
' can be produced.
Imports SolbeLia.Library
Namespace SolbeLia.ObveVik
<CanBeDeletedByUser(False), CanBeCreatedByUser(False)> _
Public Class NumberSequenceVariableTypeSection
    Inherits VariableTypeSection
    Implements INumberSequenceDefaultValueProvider

    ''' <summary>
    ''' Cached provider: Nothing until the first GetNextNumber call, and again after each
    ''' NumberGenerator assignment.
    ''' </summary>
    Private _valueProvider As NumberSequenceValueProvider

#Region " SERIALIZATION "

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(e As XElement)
        MyBase.New(e)
    End Sub

#End Region

    Private Sub CreateProvider()
        Dim generator As NumberGeneratorSectionBase
        Dim generatorId As String
        Using New TraceCategory()
            ' Leaves _valueProvider as Nothing, so GetNextNumber returns Nothing and tries again
            ' on its next call.
            If (Parent Is Nothing) Then
                Trace.WriteLine("Failed to create number provider. Parent section is null.")
                Return
            End If
            ' With no generator set, the provider is still built, using an empty id.
            generatorId = String.Empty
            generator = NumberGenerator
            If (generator IsNot Nothing) Then
                generatorId = generator.Id
            End If
            ' DirectCast throws InvalidCastException if the parent is not a VariableSection.
            _valueProvider = New NumberSequenceValueProvider(generatorId, DirectCast(Parent, VariableSection))
        End Using
    End Sub

#Region " CONSTRUCTION "

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region " PROPERTIES "

    Public ReadOnly Property NumberGeneratorRef As String
        Get
            Return [Property]("NumberGenerator").Value
        End Get
    End Property

    <IsProfileSectionReference(GetType(NumberGeneratorSectionBase))> _
    <PropertyCategory("Behavior")> _
    Public Property NumberGenerator As NumberGeneratorSectionBase
        Get
            Return TypedProperty(Of NumberGeneratorSectionBase)("NumberGenerator").TypedValue
        End Get
        Set(ByVal value As NumberGeneratorSectionBase)
            TypedProperty(Of NumberGeneratorSectionBase)("NumberGenerator").TypedValue = value
            ' Discards the cached provider, which still holds the old generator id.
            _valueProvider = Nothing
        End Set
    End Property

    <PropertyCategory("Behavior")> _
    <IsEditableProperty()> _
    Public Property GenerateOnSaveAs As Boolean
        Get
            Return TypedProperty(Of Boolean)("GenerateOnSaveAs").TypedValue
        End Get
        Set(ByVal value As Boolean)
            TypedProperty(Of Boolean)("GenerateOnSaveAs").TypedValue = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' The provider is created on the first call and then kept until NumberGenerator is set
    ''' again.
    ''' </summary>
    Public Function GetNextNumber() As String Implements INumberSequenceDefaultValueProvider.GetNextNumber
        If (_valueProvider Is Nothing) Then
            CreateProvider()
        End If
        ' Covers the case where CreateProvider returned early because there was no parent.
        If _valueProvider Is Nothing Then Return Nothing
        Return _valueProvider.GetNextNumber()
    End Function

    Protected Overrides Function CreateElement() As XElement
        Dim result As XElement = <var:NumberSequence xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"
                                     Id=<%= Guid.NewGuid.ToString() %>/>
        Return result
    End Function

End Class
End Namespace

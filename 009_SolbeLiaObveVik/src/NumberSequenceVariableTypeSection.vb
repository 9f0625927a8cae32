' Defines a number-sequence variable that produces its next value from a number generator section
' it references. A NumberSequenceValueProvider is created lazily on the first GetNextNumber call
' from the generator's Id and the parent section. It is cached in _valueProvider until
' NumberGenerator is reassigned, which discards it so that the next call builds one for the new
' generator.
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik
<CanBeCreatedByUser(False)>
<CanBeDeletedByUser(False)>
Partial Public Class NumberSequenceVariableTypeSection
    Inherits VariableTypeSection
    Implements INumberSequenceDefaultValueProvider

#Region "Constructors"
    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub
    Public Sub New(e As XElement)
        MyBase.New(e)
    End Sub
    ''' <summary>
    ''' Leaves _valueProvider unset when Parent is Nothing, which makes GetNextNumber return
    ''' Nothing; with no generator selected a provider is still built, using an empty generator id.
    ''' </summary>
    Private Sub CreateProvider()
        Using New TraceCategory()
            If Parent Is Nothing Then
                Trace.WriteLine("Failed to create number provider. Parent section is null.")
                Return
            End If

            Dim generatorId As String = String.Empty
            Dim generator As NumberGeneratorSectionBase = Me.NumberGenerator
            If generator IsNot Nothing Then
                generatorId = generator.Id
            End If

            _valueProvider = New NumberSequenceValueProvider(generatorId, Parent)
        End Using
    End Sub
    Public Sub New()

    End Sub
#End Region

#Region "Public Methods"
    Public ReadOnly Property NumberGeneratorRef As String
        Get
            Return [Property]("NumberGenerator").Value
        End Get
    End Property


    <IsProfileSectionReference(GetType(NumberGeneratorSectionBase))>
    <PropertyCategory("Behavior")>
    Public Property NumberGenerator As NumberGeneratorSectionBase
        Get
            Return TypedProperty(Of NumberGeneratorSectionBase)("NumberGenerator").TypedValue
        End Get
        Set(value As NumberGeneratorSectionBase)
            TypedProperty(Of NumberGeneratorSectionBase)("NumberGenerator").TypedValue = value
            ' Drops the cached provider because it was built with the previous generator's Id.
            _valueProvider = Nothing
        End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property GenerateOnSaveAs As Boolean
        Get
            Return TypedProperty(Of Boolean)("GenerateOnSaveAs").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("GenerateOnSaveAs").TypedValue = value
        End Set
    End Property

    Public Function GetNextNumber() As String Implements INumberSequenceDefaultValueProvider.GetNextNumber
        ' The second check is needed because CreateProvider can return without a provider when
        ' Parent is Nothing; then no number is produced, and creation is tried again on the next
        ' call.
        If _valueProvider Is Nothing Then CreateProvider()
        If _valueProvider Is Nothing Then Return Nothing

        Return _valueProvider.GetNextNumber()
    End Function

#End Region

#Region "Private Methods"
    Protected Overrides Function CreateElement() As XElement
        Dim result As XElement = <var:NumberSequence Id=<%= Guid.NewGuid().ToString() %>/>

        Return result
    End Function

#End Region
End Class
End Namespace

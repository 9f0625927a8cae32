' Supplies the next number of a sequence for a number-sequence variable. The number comes from a
' generator section that the variable references. GetNextNumber builds a
' NumberSequenceValueProvider on first use and caches it in _valueProvider. Assigning
' NumberGenerator clears that cache, so the next call rebuilds the provider with the new
' generator. The provider needs the section's Parent, so numbers can only be produced once the
' section is attached to a variable.
Imports System.ComponentModel
Imports System.Xml.Linq
Imports SolbeLia.Library
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
	<CanBeDeletedByUser(False)>
	<CanBeCreatedByUser(False)>
	Partial Public Class NumberSequenceVariableTypeSection
		Inherits VariableTypeSection
		Implements INumberSequenceDefaultValueProvider

		Public Sub New(parent As VariableSection, serializedSection As SerializedProfileSection)
			MyBase.New(parent, serializedSection)
		End Sub

		Public Sub New(e As XElement)
			MyBase.New(e)
		End Sub

		''' <summary>
		''' Builds the provider from the generator's Id and the parent variable. If no generator is
		''' referenced, the Id passed is empty. If Parent is Nothing, it only writes a trace line
		''' and leaves _valueProvider unset. DirectCast throws if Parent is not a VariableSection.
		''' </summary>
		Private Sub CreateProvider()
			Using category As New TraceCategory
				If Parent Is Nothing Then
					Trace.WriteLine("Failed to create number provider. Parent section is null.")
					Return
				End If
				Dim generatorId As String = String.Empty
				Dim sectionRef = Me.NumberGenerator
				If sectionRef IsNot Nothing Then generatorId = sectionRef.Id
				_valueProvider = New NumberSequenceValueProvider(generatorId, DirectCast(Parent, VariableSection))
			End Using
		End Sub

		Public Sub New()
		End Sub

		Public ReadOnly Property NumberGeneratorRef As String
			Get
				Return [Property]("NumberGenerator").Value
			End Get
		End Property

		<Category("Behavior")>
		<IsProfileSectionReference(GetType(NumberGeneratorSectionBase))>
		Public Property NumberGenerator As NumberGeneratorSectionBase
			Get
				Return TypedProperty(Of NumberGeneratorSectionBase)("NumberGenerator").TypedValue
			End Get
			Set
				TypedProperty(Of NumberGeneratorSectionBase)("NumberGenerator").TypedValue = Value
				' Drops the cached provider because it was built with the previous generator's Id.
				_valueProvider = Nothing
			End Set
		End Property

		<IsEditableProperty>
		<Category("Behavior")>
		Public Property GenerateOnSaveAs As Boolean
			Get
				Return TypedProperty(Of Boolean)("GenerateOnSaveAs").TypedValue
			End Get
			Set
				TypedProperty(Of Boolean)("GenerateOnSaveAs").TypedValue = Value
			End Set
		End Property

		Public Function GetNextNumber() As String Implements INumberSequenceDefaultValueProvider.GetNextNumber
			If _valueProvider Is Nothing Then
				CreateProvider()
			End If
			' This second check is needed because CreateProvider can return without creating a
			' provider. In that case callers get Nothing instead of a number.
			If _valueProvider Is Nothing Then Return Nothing
			Return _valueProvider.GetNextNumber
		End Function

		Protected Overrides Function CreateElement() As XElement
			Return <var:NumberSequence Id=<%= Guid.NewGuid.ToString %>/>
		End Function
	End Class
End Namespace

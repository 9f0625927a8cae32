' Describes a variable filled from a number generator that NumberGeneratorRef names, and hands out
' the next number through INumberSequenceDefaultValueProvider. Number generation is delegated to a
' NumberSequenceValueProvider, which is built when the type is loaded from existing markup.
Imports System.Xml.Linq
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
Partial Public Class NumberSequenceVariableType
    Inherits VariableType
    Implements INumberSequenceDefaultValueProvider

    Public Sub New(ByVal s As VariableSection)
        MyBase.New(s)
    End Sub

    Friend Sub New(ByVal e As XElement, ByVal s As VariableSection)
        MyBase.New(e, s)
        ' The provider receives the NumberGeneratorRef string as it reads at this point, together
        ' with the variable section.
        _valueProvider = New NumberSequenceValueProvider(NumberGeneratorRef, s)
    End Sub

    <IsProfileSectionReference(GetType(NumberGeneratorSectionBase))> Public Property NumberGeneratorRef As String
        Get
            Return Me.Item("NumberGeneratorRef", Element)
        End Get
        Set(ByVal value As String)
            Me.Item("NumberGeneratorRef", Element) = value
        End Set
    End Property

    Public Property GenerateOnSaveAs As Boolean
        Get
            Dim returnValue = False
            ' An absent or unparseable value reads as False; new elements also read as False,
            ' because CreateElement writes no such attribute.
            Boolean.TryParse(Me.Item("GenerateOnSaveAs", Element), returnValue)
            Return returnValue
        End Get
        Set(ByVal value As Boolean)
            Me.Item("GenerateOnSaveAs", Element) = value.ToString(Globalization.CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Function GetNextNumber() As String Implements INumberSequenceDefaultValueProvider.GetNextNumber
        Return _valueProvider.GetNextNumber
    End Function

    Friend Overrides Function CreateElement() As XElement

        Dim returnValue = <var:NumberSequence/>
        AddDefaultValue(returnValue)
        Return returnValue
    End Function
End Class
End Namespace

' Holds a named dimension selector as five plain string fields. They are copied from an XML
' element's attributes on load and written back as a `var:DimensionSelector` element. The values
' live only in the fields, so changes reach XML only when `ToXml` or `ToXmlWithoutValues` builds a
' new element. The second of these keeps just the identifying `Name` and `TargetVariableRef`,
' leaving out `Value`, `Expression` and `SelectionData`.
Imports System.Text
Imports System.Xml.Linq
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik

    Public Class DimensionSelector
        Inherits DimensionTypePart

#Region "Constructor"

        Public Sub New()

        End Sub

        ''' <summary>
        ''' The base class receives the element too. Each attribute missing from it leaves its field
        ''' as `Nothing`, not an empty string.
        ''' </summary>
        Public Sub New(e As XElement)
            MyBase.New(e)
            _name = e.@Name
            _targetVariableRef = e.@TargetVariableRef
            _value = e.@Value
            _expression = e.@Expression
            _selectionData = e.@SelectionData
        End Sub

#End Region

#Region "Properties"

        Private _name As String
        Public Property Name As String
            Get
                Return _name
            End Get
            Set(value As String)
                _name = value
            End Set
        End Property

        Private _targetVariableRef As String
        Public Property TargetVariableRef As String
            Get
                Return _targetVariableRef
            End Get
            Set(value As String)
                _targetVariableRef = value
            End Set
        End Property

        Private _selectionData As String
        Public Property SelectionData As String
            Get
                Return _selectionData
            End Get
            Set(value As String)
                _selectionData = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the value
        ''' </summary>
        ''' <returns>The value</returns>
        Private _value As String
        Public Property Value As String
            Get
                Return _value
            End Get
            Set(value As String)
                _value = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the expression
        ''' </summary>
        ''' <returns>The expression</returns>
        Private _expression As String
        Public Property Expression As String
            Get
                Return _expression
            End Get
            Set(value As String)
                Me._expression = value
            End Set
        End Property

#End Region

#Region "Functions"

        Public Overrides Function ToXml() As XElement
            ' An embedded attribute whose value is `Nothing` is not emitted by a VB XML literal,
            ' so attributes that were absent on load stay absent on output.
            Return <var:DimensionSelector Name=<%= _name %> TargetVariableRef=<%= _targetVariableRef %> Value=<%= _value %> Expression=<%= _expression %> SelectionData=<%= _selectionData %>/>
        End Function

        Friend Overrides Function ToXmlWithoutValues() As XElement
            ' `Value`, `Expression` and `SelectionData` are left out, so this form carries only
            ' which selector targets which variable.
            Return <var:DimensionSelector Name=<%= _name %> TargetVariableRef=<%= _targetVariableRef %>/>
        End Function

        Public Overrides Function ToString() As String
            ' The text is the `Name` in braces, for example "{Region}"; an empty name gives "{}".
            Dim sb As StringBuilder = New StringBuilder
            sb.Append("{"c)
            sb.Append(Name)
            sb.Append("}"c)
            Return sb.ToString
        End Function

#End Region

    End Class
End Namespace

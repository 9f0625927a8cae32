' Describes one step that assigns a value to a variable. Every setting is a named typed property
' of its XML element: the target Variable, an optional SourceVariable with a WriteToSourceVariable
' flag, a lookup table with key and value columns, and an Expression string. Compile turns
' Expression into a delegate through Z.Expressions, taking parameter types from the root section's
' variables, and keeps that delegate for reuse. CreateElement supplies the empty
' cw:AssignVariableValue element that a new section starts from.
Imports System.Xml.Linq
Imports System.ComponentModel
Imports Z.Expressions
Imports System.Collections
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class AssignVariableValueSection
    Inherits UserDefinedProfileSection
    Public Sub New(parent As TableViewsSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub


    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub


    Public Sub New()
    End Sub

    ''' <summary>
    ''' Returns the stored reference text of the Variable property as it is, without resolving it to
    ''' a VariableSection the way the Variable property does.
    ''' </summary>
    Public ReadOnly Property VariableRef As String
        Get
            Return [Property]("Variable").Value
        End Get
    End Property

    <IsProfileSectionReference()>
    <Category("GeneralProperties")>
    Public Property Variable As VariableSection
        Get
            Return TypedProperty(Of VariableSection)("Variable").TypedValue
        End Get
        Set(value As VariableSection)
            TypedProperty(Of VariableSection)("Variable").TypedValue = value
        End Set
    End Property

    <IsProfileSectionReference()>
    <Category("GeneralProperties")>
    Public Property SourceVariable As VariableSection
        Get
            Return TypedProperty(Of VariableSection)("SourceVariable").TypedValue
        End Get
        Set(value As VariableSection)
            TypedProperty(Of VariableSection)("SourceVariable").TypedValue = value
        End Set
    End Property

    <IsEditableProperty>
    <Category("GeneralProperties")>
    Public Property WriteToSourceVariable As Boolean
        Get
            Return TypedProperty(Of Boolean)("WriteToSourceVariable").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("WriteToSourceVariable").TypedValue = value
        End Set
    End Property

    <Category("LookupTable")>
    <IsProfileSectionReference()>
    Public Property LookupTable As ListSection
        Get
            Return TypedProperty(Of ListSection)("LookupTable").TypedValue
        End Get
        Set(value As ListSection)
            TypedProperty(Of ListSection)("LookupTable").TypedValue = value
        End Set
    End Property

    <IsProfileSectionReference>
    <Category("LookupTable")>
    Public Property KeyColumn As DataColumnSection
        Get
            Return TypedProperty(Of DataColumnSection)("KeyColumn").TypedValue
        End Get
        Set(value As DataColumnSection)
            TypedProperty(Of DataColumnSection)("KeyColumn").TypedValue = value
        End Set
    End Property


    <Category("LookupTable")>
    <IsProfileSectionReference>
    Public Property ValueColumn As DataColumnSection
        Get
            Return TypedProperty(Of DataColumnSection)("ValueColumn").TypedValue
        End Get
        Set(value As DataColumnSection)
            TypedProperty(Of DataColumnSection)("ValueColumn").TypedValue = value
        End Set
    End Property


    <IsEditableProperty>
    <Category("GeneralProperties")>
    Public Property Expression As String
        Get
            Return TypedProperty(Of String)("Expression").TypedValue
        End Get
        Set(value As String)
            TypedProperty(Of String)("Expression").TypedValue = value
        End Set
    End Property


    Protected Overrides Function CreateElement() As XElement
        ' Each new element gets a fresh GUID as its Id, so no two sections created this way share
        ' one.
        Return <cw:AssignVariableValue Id=<%= Guid.NewGuid() %>/>
    End Function

    ''' <summary>
    ''' Holds the delegate built by Compile, and stays Nothing until the first call.
    ''' </summary>
    Dim _cachedDelegate As Func(Of IDictionary, Object)

    ''' <summary>
    ''' Builds the delegate on the first call and returns the same instance on every later call for
    ''' this section, so Expression and the variable types are read only once.
    ''' </summary>
    Public Function Compile() As Func(Of IDictionary, Object)
        If _cachedDelegate Is Nothing Then
            Dim types = RootSection.Variables.CachedDataTypes
            ' The dictionary of types names the parameters the expression may use. The returned
            ' delegate takes an IDictionary holding their values under the same names and returns
            ' the result as Object.
            _cachedDelegate = Z.Expressions.Eval.Compile(Expression, types)
        End If
        Return _cachedDelegate
    End Function


End Class
End Namespace

' Holds the settings for assigning a value to a variable: a target variable, a source variable, a
' lookup table with key and value columns, and an expression string. Each property reads and
' writes its value through TypedProperty, keyed by the property's own name, so a renamed key would
' no longer match stored data. Compile turns Expression into a delegate that takes an IDictionary
' and returns an Object. It builds the delegate on the first call and hands back that same
' instance on later calls.
Imports System.ComponentModel

Imports Z.Expressions

Namespace SolbeLia.ObveVik
''' <summary>
''' A class that represents a variable we can assign a value to
''' using an expression evaluation
''' </summary>
Partial Public Class AssignVariableValueSection
    Inherits UserDefinedProfileSection

    ''' <summary>
    ''' Builds the section under a table-views parent from previously serialized section data.
    ''' </summary>
    Public Sub New(ByVal parent As TableViewsSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' Wraps an existing XML element, for example one read from a stored profile.
    ''' </summary>
    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Stored under the "Variable" key; this is the variable that receives the assigned value.
    ''' </summary>
    <IsProfileSectionReference()> _
    <DisplayName("Target Variable")> _
    Public Property Variable() As VariableSection
        Get
            Return Me.TypedProperty(Of VariableSection)("Variable").TypedValue
        End Get
        Set(ByVal value As VariableSection)
            Me.TypedProperty(Of VariableSection)("Variable").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Sets the name of the source variable
    ''' </summary>    
    <DisplayName("Source variable")> _
    <IsProfileSectionReference()> _
    Public Property SourceVariable() As VariableSection
        Get
            Return Me.TypedProperty(Of VariableSection)("SourceVariable").TypedValue
        End Get
        Set(ByVal value As VariableSection)
            Me.TypedProperty(Of VariableSection)("SourceVariable").TypedValue = value
        End Set
    End Property

    <IsProfileSectionReference()> _
    Public Property LookupTable() As ListSection
        Get
            Return Me.TypedProperty(Of ListSection)("LookupTable").TypedValue
        End Get
        Set(ByVal value As ListSection)
            Me.TypedProperty(Of ListSection)("LookupTable").TypedValue = value
        End Set
    End Property

    <IsProfileSectionReference()> _
    Public Property KeyColumn() As DataColumnSection
        Get
            Return Me.TypedProperty(Of DataColumnSection)("KeyColumn").TypedValue
        End Get
        Set(ByVal value As DataColumnSection)
            Me.TypedProperty(Of DataColumnSection)("KeyColumn").TypedValue = value
        End Set
    End Property

    <IsProfileSectionReference()> _
    Public Property ValueColumn() As DataColumnSection
        Get
            Return Me.TypedProperty(Of DataColumnSection)("ValueColumn").TypedValue
        End Get
        Set(ByVal value As DataColumnSection)
            Me.TypedProperty(Of DataColumnSection)("ValueColumn").TypedValue = value
        End Set
    End Property

    <IsEditableProperty()> _
    <DisplayName("Expression")> _
    Public Property Expression() As String
        Get
            Return Me.TypedProperty(Of String)("Expression").TypedValue
        End Get
        Set(ByVal value As String)
            Me.TypedProperty(Of String)("Expression").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Used for new sections: declares the cw prefix for rootNameSpace and gives the element an Id
    ''' from a fresh Guid, so two new sections never share an Id.
    ''' </summary>
    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        Dim root As XElement = <AssignVariableValue <%= New XAttribute(XNamespace.Xmlns + "cw", ProfileSection.rootNameSpace.NamespaceName) %>
                                   Id=<%= Guid.NewGuid %>/>
        Return root
    End Function

    ''' <summary>
    ''' Compiles a delegate function from the expression
    ''' </summary>
    Public Function Compile() As Func(Of IDictionary, Object)
        ' The compile step runs only while no delegate is cached, so repeated calls avoid
        ' recompiling.
        If Me._cachedDelegate Is Nothing Then
            ' The data-type information kept on the root section's Variables is passed to the
            ' compiler as the type information for the names the expression uses.
            Dim dataTypeInfo = Me.RootSection.Variables.CachedDataTypes
            ' Eval.Compile from Z.Expressions parses the expression text; a syntax error in
            ' Expression surfaces here, on the first call.
            Me._cachedDelegate = Eval.Compile(Me.Expression, dataTypeInfo)
        End If
        Return _cachedDelegate

    End Function


End Class
End Namespace

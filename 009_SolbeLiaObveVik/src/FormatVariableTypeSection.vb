Imports Z.Expressions
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
<CanBeCreatedByUser(False)>
<CanBeDeletedByUser(False)>
Public Class FormatVariableTypeSection
    Inherits VariableTypeSection

#Region "Constructors"
    ''' <summary>
    ''' Create variable type by assigning section parent and serialized item.
    ''' </summary>
    ''' <param name="parent"></param>
    ''' <param name="serializedSection"></param>
    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    ''' <summary>
    ''' Create variable type without assinging parent nor serialized item. Used for deserialization.
    ''' </summary>
    Public Sub New()

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Property for variable reference.
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property FormatVariableRef As String
        Get
            Return [Property]("FormatVariable").Value
        End Get
    End Property

    ''' <summary>
    ''' The variable from which the value passed to the feature will originate from
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <IsProfileSectionReference>
    <PropertyCategory("Behavior")>
    Public Property FormatVariable As VariableSection
        Get
            Return Me.TypedProperty(Of VariableSection)("FormatVariable").TypedValue
        End Get
        Set(ByVal value As VariableSection)
            Me.TypedProperty(Of VariableSection)("FormatVariable").TypedValue = value
        End Set
    End Property

    <IsMultipleChoiceProperty>
    <PropertyCategory("Behavior")>
    Public Property FormatTarget As String
        Get
            Return [Property]("FormatTarget").Value
        End Get
        Set(ByVal value As String)
            [Property]("FormatTarget").Value = value
        End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property FormatExpression As String
        Get
            Return [Property]("FormatExpression").Value
        End Get
        Set(ByVal value As String)
            [Property]("FormatExpression").Value = value
        End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property CustomExpression As String
        Get
            Return [Property]("CustomExpression").Value
        End Get
        Set(ByVal value As String)
            [Property]("CustomExpression").Value = value
        End Set
    End Property

    ''' <summary>
    ''' Property for variable reference.
    ''' </summary>
    ''' <returns></returns>
    <IsProfileSectionReference>
    <PropertyCategory("Behavior")>
    Public Property CustomExpressionVariable As VariableSection
        Get
            Return Me.TypedProperty(Of VariableSection)("CustomExpressionVariable").TypedValue
        End Get
        Set(ByVal value As VariableSection)
            Me.TypedProperty(Of VariableSection)("CustomExpressionVariable").TypedValue = value
        End Set
    End Property


    ''' <summary>
    ''' Property for variable reference.
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property CustomExpressionVariableRef As String
        Get
            Return [Property]("CustomExpressionVariable").Value
        End Get
    End Property

    ''' <summary>
    ''' Holds the last compiled delegate. Compile reuses it and ignores a changed expression unless
    ''' force is True.
    ''' </summary>
    Private _cachedDelegate As Func(Of IDictionary, Object)


    Friend Shared Function CompileExpression(ByVal rootSection As RootSection, ByVal expression As String, ByVal throwException As Boolean) As Func(Of IDictionary, Object)
        ' Names and types of the root's variables become the typed parameters that the compiled
        ' delegate reads from its dictionary.
        Dim appVariableDataTypes As Dictionary(Of String, Type) = rootSection.Variables.CollectDataTypes()

        Dim context As New EvalContext
        context.RegisterType(GetType(Expressions))
        context.RegisterStaticMethod(GetType(Expressions))
        context.RegisterAlias("xpr", "Expressions")
        context.RegisterAlias("IIf", "Expressions.IIf")
        context.RegisterAlias("TryCatch", "Expressions.TryCatch")
        ' Binding and name lookup ignore case, so users need not match the case of registered
        ' names.
        context.BindingFlags = context.BindingFlags Or Reflection.BindingFlags.IgnoreCase
        context.IsCaseSensitive = False


        Dim d As Func(Of IDictionary, Object)
        Try
            d = context.Compile(expression, appVariableDataTypes)
        Catch ex As Exception
            ' With throwException set, the error reaches the caller and nothing is traced.
            If (throwException) Then Throw
            ' Otherwise the error is traced and a delegate returning its message is handed back,
            ' so evaluation yields the error text instead of failing.
            Trace.TraceError("Error when compiling variable expression ""{0}"": {1}", expression, ex.Message)
            'We need to compile an expression so we have a valid return value. Get the message so the trace has the proper value if the user wants to put the message in the output of the variable
            Return Function(dict As IDictionary) ex.Message

        End Try
        Return d
    End Function

    Public Function Compile(ByVal expression As String, Optional ByVal force As Boolean = False) As Func(Of IDictionary, Object)
        ' force both recompiles and makes compile errors throw; without it, the first result stays
        ' cached, even an error delegate.
        If force Or _cachedDelegate Is Nothing Then _cachedDelegate = CompileExpression(RootSection, expression, force)
        Return _cachedDelegate
    End Function


#End Region

#Region "ProfilePicklistItems"

    ''' <summary>
    ''' Overrides behavior to add dependent potential values
    ''' </summary>
    ''' <param name="prop"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Overrides Function GetPotentialValuesFor(ByVal prop As ProfileSectionProperty) As System.Collections.Generic.IEnumerable(Of Object)
        ' FormatTarget offers only Value and ValueSource.
        If prop.PropertyInfo.Name = "FormatTarget" Then
            Return New Object() {"Value", "ValueSource"}
        End If
        Return MyBase.GetPotentialValuesFor(prop)
    End Function


#End Region

#Region "Methods"


    ''' <summary>
    ''' Creates a new section element and adds a default variable transform attribute
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function CreateElement() As XElement
        ' New elements start with empty FormatVariableRef and FormatTarget attributes so that both
        ' attributes are always present.
        Dim result As XElement = <var:Format Id=<%= Guid.NewGuid.ToString %> FormatVariableRef="" FormatTarget=""/>

        Return result
    End Function
#End Region

End Class
End Namespace

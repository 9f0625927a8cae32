' Defines a profile mode for a connector. The mode stores a base address and a cache folder, and
' it takes its classifications from the properties mode set in BasedOnMode. It also holds a
' builtin Variables child whose entries link a profile variable to a connector variable name.
' CreateChildren has to run before Variables or either mapper factory is used, because that call
' is where the Variables child is created and stored. Each factory reads the current mapping
' entries once and returns a delegate that copies values in one direction, with profile variables
' keyed by Id and connector values keyed by variable name.
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    <RequiresExtension("SoveliaConnectorExtension")>
    Public Class SoveliaConnectorModeSection
        Inherits UserDefinedVisibilityModeSection

        ''' <summary>
        ''' Assigned only in CreateChildren and Nothing until then, so Variables and both mapper
        ''' factories depend on that call having run first.
        ''' </summary>
        Private _variablesSection As SoveliaConnectorVariablesSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()

        End Sub

        ''' <summary>
        ''' The getter always returns False and the setter discards the value, so assigning True has
        ''' no effect on this mode.
        ''' </summary>
        Public Overrides Property ShowTableViewsByDefault As Boolean
            Get
                Return False
            End Get
            Set(value As Boolean)

            End Set
        End Property

        <PropertyCategory("GeneralProperties"), IsEditableProperty()>
        Public Property BaseAddress As String
            Get
                Return [Property]("BaseAddress").Value
            End Get
            Set(value As String)
                [Property]("BaseAddress").Value = value
            End Set
        End Property

        <PropertyCategory("GeneralProperties"), IsEditableProperty()>
        Public Property CacheFolder As String
            Get
                Return [Property]("CacheFolder").Value
            End Get
            Set(value As String)
                [Property]("CacheFolder").Value = value
            End Set
        End Property

        <IsProfileSectionReference, PropertyCategory("GeneralProperties")>
        Public Property BasedOnMode As PropertiesModeSection
            Get
                Return TypedProperty(Of PropertiesModeSection)("BasedOnMode").TypedValue
            End Get
            Set(value As PropertiesModeSection)
                TypedProperty(Of PropertiesModeSection)("BasedOnMode").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Classifications come from the referenced properties mode, so a connector mode without
        ''' BasedOnMode yields Nothing and callers must handle that.
        ''' </summary>
        Public Overrides Function GetClassifications() As ClassificationsSection
            If BasedOnMode Is Nothing Then Return Nothing
            Return BasedOnMode.Classifications
        End Function

        Protected Overrides Function CreateElement() As XElement
            ' Each newly created element gets a fresh GUID as its Id, so two new connector modes
            ' never share an Id.
            Dim e As XElement = <cw:SoveliaConnectorMode Id=<%= Guid.NewGuid.ToString %>/>

            Return e

        End Function

        Public ReadOnly Property Variables As SoveliaConnectorVariablesSection
            Get
                Return _variablesSection
            End Get
        End Property

        Public Overrides Sub CreateChildren()
            MyBase.CreateChildren()
            ' The result is kept in _variablesSection so that Variables and the mapper factories
            ' can reach the mapping entries.
            _variablesSection = AddChild(Of SoveliaConnectorVariablesSection)(Nothing, Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' The entries are read into an array when this factory is called, so entries added later
        ''' are not seen by the returned function. For each entry with a Variable, the function asks
        ''' variableSource for the value of that variable's Id and stores it under the mapped name.
        ''' If two entries share a name, the later entry overwrites the earlier one's value.
        ''' </summary>
        Public Function CreateVariableSourceToSoveliaObjectMapper() As Func(Of Func(Of String, String), IDictionary(Of String, String))
            Dim variableSections As SoveliaConnectorVariableSection() =
                Variables.FindChildren(Of SoveliaConnectorVariableSection)(Nothing).ToArray

            Return Function(variableSource)
                       Dim result As New Dictionary(Of String, String)
                       For Each v In variableSections
                           ' Entries with no Variable selected are skipped and produce no key at
                           ' all.
                           If v.Variable Is Nothing Then Continue For
                           result(v.SoveliaVariableName.VariableName) = variableSource.Invoke(v.Variable.Id)
                       Next
                       Return result
                   End Function
        End Function

        ''' <summary>
        ''' Opposite direction: for each entry with a Variable, the returned action reads the mapped
        ''' name from soveliaObject and passes the value to variableSource under the variable Id.
        ''' Like the other factory, it uses the entries as they were when the factory was called.
        ''' </summary>
        Public Function CreateSoveliaObjectToVariableSourceMapper() As Action(Of Action(Of String, String), IDictionary(Of String, String))
            Dim variableSections As SoveliaConnectorVariableSection() =
                Variables.FindChildren(Of SoveliaConnectorVariableSection)(Nothing).ToArray

            Return Sub(variableSource, soveliaObject)
                       Dim values As New Dictionary(Of String, String)
                       For Each v In variableSections
                           If v.Variable Is Nothing Then Continue For

                           Dim val As String = Nothing
                           ' A name that is absent from soveliaObject still causes a call, with
                           ' Nothing, so the variable is cleared rather than left with its old
                           ' value.
                           If soveliaObject.TryGetValue(v.SoveliaVariableName.VariableName, val) Then
                               variableSource.Invoke(v.Variable.Id, val)
                           Else
                               variableSource.Invoke(v.Variable.Id, Nothing)
                           End If
                       Next
                   End Sub
        End Function

    End Class

    Public Class SoveliaConnectorVariablesSection
        Inherits BuiltinProfileSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Always True, so this child is treated as a builtin part of its parent mode.
        ''' </summary>
        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Dim e As XElement = <cw:Variables/>

            Return e
        End Function

    End Class

End Namespace

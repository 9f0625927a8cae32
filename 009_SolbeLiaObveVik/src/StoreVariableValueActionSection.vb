' Defines a pair of internal action steps that save a variable's value and later put it back.
' StoreVariableValueActionStepSection keeps the variable, while
' RestoreVariableValueActionStepSection targets a variable and references the store step through
' StoreSection. Each class has a constructor that builds it from a
' CopyVariableValueActionStepSection, copying that step's Id and taking its Variable or its
' TargetVariable respectively. Display names fall back to "(???)" for any missing reference.
Imports <xmlns:cw="http://www.schemas.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    ''' <summary>
    ''' This action step will store the value of a variable for a later restore step
    ''' </summary>
    ''' <remarks>
    ''' Used by MAKE INDEPENDENT
    ''' </remarks>
    Friend Class StoreVariableValueActionStepSection
        Inherits VariableActionStepSection

#Region "Constructors"
        Friend Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub
        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub
        Friend Sub New()
            MyBase.New()
        End Sub
        Public Sub New(source As CopyVariableValueActionStepSection)
            MyBase.New()
            ' Overwrites the element's Id with the source step's Id, so this step carries the same
            ' Id as the copy step it was made from. The cast reads Id as declared on
            ' XmlElementSectionBase.
            Me.Element.@Id = CType(source, XmlElementSectionBase).Id
            Me.Variable = source.Variable
        End Sub
#End Region

#Region "Create XElement"
        Protected Overrides Function CreateElement() As XElement
            Return <cw:StoreVariableValueActionStep Id=<%= Guid.NewGuid.ToString %>/>
        End Function
#End Region

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Dim variableSection = Me.Variable
                If variableSection Is Nothing Then Return String.Format("Store variable (???) value")

                Return String.Format("Store variable {0} value", variableSection.DisplayName)
            End Get
        End Property


    End Class

    ''' <summary>
    ''' This action step will restore the value of a variable to its inital state (before it was cleared)
    ''' </summary>
    ''' <remarks>
    ''' Used by MAKE INDEPENDENT
    ''' </remarks>
    Friend Class RestoreVariableValueActionStepSection
        Inherits VariableActionStepSection

#Region "Constructors"
        Friend Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub
        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub
        Friend Sub New()
            MyBase.New()
        End Sub
        Public Sub New(source As CopyVariableValueActionStepSection)
            MyBase.New()
            ' Takes the source's Id just as the store constructor does, so a store step and a
            ' restore step built from the same copy step end up with identical Ids. The restored
            ' variable is the copy's target, not its source variable.
            Me.Element.@Id = CType(source, XmlElementSectionBase).Id
            Me.Variable = source.TargetVariable
        End Sub
#End Region

        <IsProfileSectionReference>
        <PropertyCategory("GeneralProperties")>
        Public Property StoreSection As StoreVariableValueActionStepSection
            Get
                Return TypedProperty(Of StoreVariableValueActionStepSection)(NameOf(StoreSection)).TypedValue
            End Get
            Set(value As StoreVariableValueActionStepSection)
                TypedProperty(Of StoreVariableValueActionStepSection)(NameOf(StoreSection)).TypedValue = value
            End Set
        End Property

#Region "Create XElement"
        Protected Overrides Function CreateElement() As XElement
            Return <cw:RestoreVariableValueActionStep Id=<%= Guid.NewGuid.ToString %>/>
        End Function
#End Region

        Public Overrides ReadOnly Property DisplayName As String
            Get
                ' Variable and store are resolved independently. Example: variable Width with no
                ' store gives "Restore variable Width from (???)". With a store for Width it gives
                ' "Restore variable Width from Store variable Width value".
                Dim variableName As String = "(???)"
                Dim variableSection = Me.Variable
                If variableSection IsNot Nothing Then variableName = variableSection.DisplayName

                Dim storeName As String = "(???)"
                Dim store = Me.StoreSection
                If store IsNot Nothing Then storeName = store.DisplayName

                Return String.Format("Restore variable {0} from {1}", variableName, storeName)
            End Get
        End Property


    End Class

End Namespace

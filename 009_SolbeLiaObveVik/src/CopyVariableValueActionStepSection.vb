' Defines two variable action steps, ClearVariableValueActionStepSection and
' ApplyDefaultValueActionStepSection, which differ only in the element they create and the text
' they show. Both build on VariableActionStepSection and its Variable reference. Each new element
' gets a fresh GUID Id, and each display name shows "(???)" in place of the variable name while no
' variable is set.
Imports <xmlns:cw="http://www.schemas.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class ClearVariableValueActionStepSection
        Inherits VariableActionStepSection

#Region "Constructors"
        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub
        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub
        Public Sub New()
            MyBase.New()
        End Sub
#End Region

#Region "Create XElement"
        Protected Overrides Function CreateElement() As XElement
            ' A new GUID for each created element keeps each step's Id distinct.
            Return <cw:ClearVariableValueActionStep Id=<%= Guid.NewGuid.ToString %>/>
        End Function
#End Region

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Dim variableSection = Me.Variable
                ' String.Format with no arguments just returns the literal. Example: a variable
                ' displayed as Width gives "Clear variable Width".
                If variableSection Is Nothing Then Return String.Format("Clear variable (???)")

                Return String.Format("Clear variable {0}", variableSection.DisplayName)
            End Get
        End Property


    End Class

    ''' <summary>
    ''' This action step sets the value of the speicified variable to the default value of the variable.
    ''' </summary>
    Public Class ApplyDefaultValueActionStepSection
        Inherits VariableActionStepSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub
        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub
        Public Sub New()
            MyBase.New()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Return <cw:ApplyDefaultValueActionStep Id=<%= Guid.NewGuid.ToString %>/>
        End Function

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Dim variableSection = Me.Variable
                If variableSection Is Nothing Then Return String.Format("Apply default value to variable (???)")

                Return String.Format("Apply default value to variable {0}", variableSection.DisplayName)
            End Get
        End Property


    End Class
End Namespace

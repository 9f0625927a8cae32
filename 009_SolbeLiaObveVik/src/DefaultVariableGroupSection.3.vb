Namespace SolbeLia.ObveVik

''' <summary>
''' the purpose of this class is to create a named container for all the standard WorkItemDefinitions from
''' GarneRia so that they can be easily identified as built in from the user created variables.
''' </summary>
''' <remarks>The constructors are intentionally internal to protect the class from use other than as it was intended.
''' If a user tries to create one from the command window, it will not work and furthermore, the profile
''' will not load because there are no public constructors.</remarks>
Public Class DefaultVariableGroupSection
    Inherits VariableGroupSection


    Friend Sub New(ByVal parent As Profile.VariablesSection, ByVal serializedSection As Api.SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As System.Xml.Linq.XElement)
        MyBase.New(e)
    End Sub

    Friend Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        ' The Id is the fixed "DefaultVariableGroup" rather than a new GUID, so the built-in group
        ' always carries the same identifier.
        Dim element = <var:VariableDefinitionGroup xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"
                          Id="DefaultVariableGroup"/>
        Return element
    End Function

    ''' <summary>
    ''' True is what separates this container of built-in definitions from user-created variable
    ''' groups.
    ''' </summary>
    Public Overrides ReadOnly Property IsBuiltinSection() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' The name is fixed because this group has no editable Name property.
        Return "Default Variable Group"

    End Function

    Public Overrides ReadOnly Property DisplayName() As String
        Get
            Return "Default Variable Group"
        End Get
    End Property

End Class
End Namespace

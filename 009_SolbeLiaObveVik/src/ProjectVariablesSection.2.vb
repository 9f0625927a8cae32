' Declares the builtin "Project variables" container and the project variable entry. The entry
' reuses all variable-input behaviour and differs only in emitting a cw:ProjectVariable element
' with its own GUID Id.
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Xml
Imports Xml = System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class ProjectVariablesSection
    Inherits BuiltinProfileSection
    Friend Sub New(e As Xml.XElement)
        MyBase.New(e)
    End Sub
    Friend Sub New()
    End Sub

    Public Overrides ReadOnly Property DisplayName As String
        Get
            Return "Project variables"
        End Get
    End Property
    Protected Overrides Function CreateElement() As Xml.XElement
        Dim e As Xml.XElement = <cw:ProjectVariables/>
        Return e
    End Function
End Class
''' <summary>
''' Header, variable binding, legacy command parsing and usage lookup all come from
''' VariableInputSection.
''' </summary>
Public Class ProjectVariableSection
    Inherits VariableInputSection
    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub
    Public Sub New(e As Xml.XElement)
        MyBase.New(e)
    End Sub
    Public Sub New()

    End Sub
    Protected Overrides Function CreateElement() As XElement
        Dim e As XElement = <cw:ProjectVariable Id=<%= Guid.NewGuid().ToString() %>/>
        Return e
    End Function
End Class
End Namespace

' Defines the built-in container section shown as "Project variables". Its constructors are
' Friend, so only code in this assembly creates it, either from an existing element or blank.
Namespace SolbeLia.ObveVik
    Public Class ProjectVariablesSection
        Inherits BuiltinProfileSection

        Friend Sub New(e As Xml.Linq.XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New
            MyBase.new
        End Sub

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return "Project variables"
            End Get
        End Property

        Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
            Dim ns As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"

            Dim name = ns.GetName("ProjectVariables")

            Dim varns As XNamespace = "http://www.w3.org/2000/xmlns/"

            Dim varnsName = varns.GetName("cw")

            Dim result = New XElement(name)
            ' Only the cw prefix is declared for the profile namespace; no Id attribute is added,
            ' unlike the single project variable.
            result.Add(New XAttribute(varnsName, ns))

            Return result
        End Function

    End Class
End Namespace

' Collects the DatabaseConnection elements of the profile's Lists element as
' DatabaseConnectionSection children, and is compiled only when LISA is not defined. It wraps no
' XML element of its own.
#If Not LISA Then

Namespace SolbeLia.ObveVik
    Public Class DatabaseListsSection
        Inherits ProfileSection


        Friend Sub New(parent As ProfileSection)
            MyBase.New(parent)
        End Sub

        Public Overrides Sub CreateChildren()
            Dim ns As XNamespace = XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")

            Dim querySetXName As XName = ns + "DatabaseConnection"

            ' Reads from Root.Profile.Lists rather than from an element of this section, so the
            ' profile must already be loaded when this runs.
            For Each querySetElement In Root.Profile.Lists.Elements(querySetXName)
                AddChild(New DatabaseConnectionSection(Me, querySetElement), -1)
            Next

            MyBase.CreateChildren()

        End Sub

        Public Overrides ReadOnly Property ValidDropTypes As IEnumerable(Of Type)
            Get
                Return New Type() {GetType(DatabaseConnectionSection)}
            End Get
        End Property

    End Class
End Namespace
#End If

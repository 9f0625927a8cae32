' Collects the DataFolder elements of the profile's Lists element as DataFolderSection children,
' and is compiled only when LISA is not defined. It wraps no XML element of its own.
#If Not LISA Then
Namespace SolbeLia.ObveVik
    Public Class FileListsSection
        Inherits ProfileSection


        Friend Sub New(parent As ProfileSection)
            MyBase.New(parent)
        End Sub

        Public Overrides Sub CreateChildren()
            Dim ns As XNamespace = XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")

            Dim querySetXName As XName = ns + "DataFolder"

            ' Reads from Root.Profile.Lists, so the profile must already be loaded when
            ' CreateChildren is called.
            For Each querySetElement In Root.Profile.Lists.Elements(querySetXName)
                AddChild(New DataFolderSection(Me, querySetElement), -1)
            Next

            MyBase.CreateChildren()

        End Sub

        Public Overrides ReadOnly Property ValidDropTypes As IEnumerable(Of Type)
            Get
                Return New Type() {GetType(DataFolderSection)}
            End Get
        End Property

    End Class
End Namespace
#End If

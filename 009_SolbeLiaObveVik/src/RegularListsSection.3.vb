' Builds the container section that holds every regular list in the profile. It creates one
' RegularListSection for each List element found under any ProfileDataSource, and it accepts only
' that type in drag and drop.
Namespace SolbeLia.ObveVik
    Public Class RegularListsSection
        Inherits ProfileSection

        Friend Sub New(parent As ListsSection)
            MyBase.New(parent)
        End Sub

        Public Overrides Sub CreateChildren()
            Dim lists As XElement = Root.Profile.Lists

            ' The second Elements call flattens the result, so List elements from all
            ' ProfileDataSource nodes are collected, not just the first.
            For Each listElement In lists.Elements("{http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd}ProfileDataSource").Elements("{http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd}List")
                Dim list As RegularListSection = New RegularListSection(Me, listElement)
                ' Each list's children are built before the list is attached to this parent.
                list.CreateChildren()
                AddChild(list)
            Next
        End Sub

        Public Overrides Sub AddChild(section As ProfileSection, Optional index As Integer = -1)
            MyBase.AddChild(section, index)
        End Sub

        Public Overrides ReadOnly Property ValidDropTypes As IEnumerable(Of Type)
            Get
                Return New Type() {GetType(RegularListSection)}
            End Get
        End Property
    End Class
End Namespace

' Declares a section type allowed under a ListSection parent; it adds no behaviour and passes each
' constructor's arguments to DataColumnSectionBase.
Namespace SolbeLia.ObveVik
    <ParentSectionType(GetType(ListSection))>
    Public Class DataColumnSection
        Inherits DataColumnSectionBase

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New()

        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

    End Class

End Namespace

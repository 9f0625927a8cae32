' Lists the parent section types that a section type declares through ParentSectionTypeAttribute.
#Region " Imports "

Imports System.Collections.Generic

#End Region

Namespace SolbeLia.ObveVik
Public MustInherit Class UserDefinedProfileSection
    Inherits DetachedXmlElementSection

    Public Shared Iterator Function EnumerateParentSectionTypes(sectionType As Type) As IEnumerable(Of Type)

        ' Inherited attributes are included, and one type is yielded per attribute.
        For Each t As ParentSectionTypeAttribute In sectionType.GetCustomAttributes(GetType(ParentSectionTypeAttribute), True)
            Yield t.ParentSectionType
        Next

    End Function

End Class

End Namespace

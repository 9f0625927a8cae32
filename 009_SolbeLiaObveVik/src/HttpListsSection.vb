' Creates one HTTP connection section per cw:HttpConnection element under the profile's Lists
' element, and accepts only that section type as a dropped child.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class HttpListsSection
    Inherits ProfileSection

    Friend Sub New(parent As ProfileSection)
        MyBase.New(parent)
    End Sub

#Region " Child types "

    Public Overrides Sub CreateChildren()
        ' Reads from the profile root rather than from this section's own element.
        For Each childElement In Root.Profile.Lists.<cw:HttpConnection>
            AddChild(New HttpConnectionSection(Me, childElement), -1)
        Next
        MyBase.CreateChildren()
    End Sub

    Public Overrides ReadOnly Property ValidDropTypes As IEnumerable(Of Type)
        Get
            Return {GetType(HttpConnectionSection)}
        End Get
    End Property

#End Region

End Class


End Namespace

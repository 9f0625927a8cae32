' Abstract profile section that passes each of its three constructors straight to
' UserDefinedProfileSection and reports IsBuiltinSection as False, for itself and for any subclass
' that does not override it again.
Namespace SolbeLia.ObveVik
Public MustInherit Class ProfileSectionDetailSection
    Inherits SolbeLia.ObveVik.UserDefinedProfileSection

    Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub
    Protected Sub New(e As System.Xml.Linq.XElement)
        MyBase.New(e)
    End Sub
    Protected Sub New()
        MyBase.New()
    End Sub

    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
        Get
            Return False
        End Get
    End Property
End Class
End Namespace

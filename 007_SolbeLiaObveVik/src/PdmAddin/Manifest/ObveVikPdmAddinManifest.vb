Imports SolbeLia.Library.Xml

Namespace SolbeLia.ObveVik.PdmAddin.Manifest

    Partial Public Class ObveVikPdmAddinManifest
        Inherits XmlBase

    End Class


End Namespace

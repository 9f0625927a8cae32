' Chooses which ModeSection to build from an element, sending old-schema Mode elements to
' LegacyModeSection together with the user-message service.
Imports System.Xml.Linq
Imports SolbeLia.InteropInterfaces
Imports SolbeLia.Library.Xml
Imports SolbeLia.Library.Common
Imports SolbeLia.Interfaces.Application
Namespace SolbeLia.ObveVik
    Partial Public Class ModeSection

        Public Shared Function FromXml( _
                                        ByVal e As XElement, _
                                        ByVal msg As Interfaces.Application.IUserMessage) As ModeSection
            If e Is Nothing Then
                Throw New NullReferenceException("e")
            End If
            ' Both the namespace and the local name must match; a Mode element in the 6.0.0
            ' namespace, for example, gets a plain ModeSection.
            If e.Name.NamespaceName = "http://www.solbelia.com/Schemas/ObveVik/Profile.1.1.1.xsd" AndAlso e.Name.LocalName = "Mode" Then
                Return New LegacyModeSection(e, msg)
            End If
            Return New ModeSection(e)
        End Function

    End Class
End Namespace

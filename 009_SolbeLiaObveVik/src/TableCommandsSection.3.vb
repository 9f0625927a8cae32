Namespace SolbeLia.ObveVik
''' <summary>
''' A class that represents the list of commands that can be run on data
''' </summary>
Public Class TableCommandsSection
    Inherits BuiltinProfileSection

    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Friend Sub New()

    End Sub

    ''' <summary>
    ''' Converts legacy cw:Command children into CommandSection entries titled "Table commands",
    ''' then lets the base class finish its own parsing.
    ''' </summary>
    Protected Overrides Sub ParseLegacyData()
        ParseLegacyData(Of CommandSection)(Me.Element.Elements(ProfileSection.rootNameSpace + "Command"), _
                                "Table commands", Nothing)
        MyBase.ParseLegacyData()
    End Sub

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        ' The xmlns:cw declaration on the empty root lets child elements in the profile namespace
        ' serialize with the cw prefix.
        Dim root As XElement = <Commands <%= New XAttribute(XNamespace.Xmlns + "cw", ProfileSection.rootNameSpace.NamespaceName) %>/>
        Return root
    End Function

End Class
End Namespace

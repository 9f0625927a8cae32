Namespace SolbeLia.ObveVik
''' <summary>
''' Returns the list of tables that can be part of a mode
''' </summary>
Public Class TableViewsSection
    Inherits BuiltinProfileSection

    Friend Sub New()
    End Sub

    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Protected Overrides Sub ParseLegacyData()
        ' Each legacy cw:TableView child becomes an ItemTableSection titled "Table views" before
        ' the base class parses.
        ParseLegacyData(Of ItemTableSection)(Me.Element.Elements(ProfileSection.rootNameSpace + "TableView"), _
                                "Table views", Nothing)
        MyBase.ParseLegacyData()
    End Sub

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        Dim root As XElement = <TableViews <%= New XAttribute(XNamespace.Xmlns + "cw", ProfileSection.rootNameSpace.NamespaceName) %>/>
        Return root
    End Function

    ''' <summary>
    ''' Return a string that represents the current object    
    ''' </summary>    
    Public Overrides Function ToString() As String
        ' Assumes an enclosing ModeSection is found; for a mode shown as "Design" the result is
        ' "Design / Table Views".
        Dim parentMode = Me.FindParent(Of ModeSection)()
        Return (String.Format("{0} / Table Views", parentMode.DisplayName))
    End Function
End Class
End Namespace

' Built-in container for table views. During legacy upgrade, it detaches its own element from its
' parent. It then hands the TableView children to the generic legacy parser as ItemTableSection
' items labelled "Table views".
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik
Public Class TableViewsSection
    Inherits BuiltInProfileSection

    Friend Sub New()
    End Sub

    Friend Sub New( ByVal e As XElement )
        MyBase.New(e)
    End Sub

    Protected Overrides Sub ParseLegacyData()
        Dim n As XName = XNamespace.Get( "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd" ).GetName( "TableView" )

        ' The Legacy TableView is removed
        If Me.Element.Parent IsNot Nothing Then
            Me.Element.Remove()
        End If

        ParseLegacyData(Of ItemTableSection)( Element.Elements( n ) , "Table views" , Nothing )

        MyBase.ParseLegacyData()

    End Sub

    Protected Overrides Function CreateElement() As XElement
        Return New XElement( XNamespace.Get( "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd" ).GetName( "TableViews" ) , _
                                New XAttribute( XNamespace.Xmlns.GetName( "cw" ) , "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd" ) )
    End Function


    Public Overrides Function ToString() As String
        ' Needs a ModeSection ancestor; if FindParent returns Nothing, reading DisplayName throws.
        Return $"{FindParent(Of ModeSection).DisplayName} / Table Views"
    End Function


End Class

End Namespace

' Builds one XML tree from several material database files. Each file is run through the inherited
' style sheet, and the results are gathered under a single Category element named "Material
' Databases". RootItem wraps the root of Xml in an XmlItem, so every read of either property
' reloads and transforms every file.
Imports System.Xml
Imports System.Xml.Xsl

Public Class MaterialDataBaseDataSource
    Inherits XmlDataSource


    Public Property DatabasePaths As List(Of String)

    Public Overrides ReadOnly Property Xml As System.Xml.Linq.XDocument
        Get
            Dim ns = XNamespace.Get("")
            Dim categoryName = ns.GetName("Category")
            Dim dnNameName = ns.GetName("Name")
            Dim dnDescriptionName = ns.GetName("Description")
            Dim outputDoc As New XDocument
            Dim databasesElement As New XElement(categoryName)
            databasesElement.Add(New XAttribute(dnNameName, "Material Databases"))
            databasesElement.Add(New XAttribute(dnDescriptionName, "Material Databases"))
            databasesElement.Add("")
            ' DatabasePaths must be set. Each path is loaded in list order and its transformed
            ' root is appended as the next child.
            For Each db In Me.DatabasePaths
                Dim outputXmlDoc As New XmlDocument()
                ' With no resolver, the loader does not fetch external resources such as DTDs that
                ' the file refers to.
                outputXmlDoc.XmlResolver = Nothing
                outputXmlDoc.Load(db)
                Dim xslArgument As New XsltArgumentList()
                Dim dbName = IO.Path.GetFileNameWithoutExtension(db)
                Dim dbFileName = IO.Path.GetFileName(db)
                ' Remap "SolidWorks Materials" database
                If dbName.Equals("solidworks materials", StringComparison.InvariantCultureIgnoreCase) Then
                    dbName = "SolidWorks Materials"
                End If
                ' The style sheet receives the name without extension and the file name, e.g.
                ' "C:\db\steel.xml" gives "steel" and "steel.xml".
                xslArgument.AddParam("DatabaseName", "", dbName)
                xslArgument.AddParam("DatabaseFileName", "", dbFileName)
                Dim resultXml As XmlDocument = DirectCast(Library.Xml.XmlProcessor.TransformXml(outputXmlDoc, StyleSheet, xslArgument), XmlDocument)
                Dim xResult = XDocument.Parse(resultXml.OuterXml)
                databasesElement.Add(xResult.Root)
            Next
            outputDoc.Add(databasesElement)
            Return outputDoc
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Overrides ReadOnly Property RootItem As IHierarchicalDataItem
        Get
            Dim item As New XmlItem()
            item.Name = "Material Databases"
            item.Source = Me.Xml.Root
            Return item
        End Get
    End Property

End Class

Namespace SolbeLia.ObveVik

    Partial Public Class XmlExportSection

        ''' <summary>
        ''' The layout of an XML export: the table as shown, or the items.
        ''' </summary>
        Public Enum XmlExportSchema
            Table
            Items
        End Enum

    End Class

End Namespace

' Adds one Behavior flag, ExportMainAssemblyOnly, on top of the export section it inherits. Target
' directory, file naming, extension and sheet filtering all come from the base classes. The flag
' is kept in the shared property store under the key ExportMainAssemblyOnly, so the getter and
' setter must both use that exact string.
Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Represents options for printing a sheet using an Export (such as DWG or DXF) as the facet printing.
    ''' </summary>
    Public MustInherit Class ExportOutputSection
        Inherits PrintModeDocumentExportSection

        Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(parent As ModesSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Protected Sub New()
            MyBase.New()
        End Sub


        <IsEditableProperty>
        <PropertyCategory("Behavior")>
        Public Property ExportMainAssemblyOnly() As Boolean
            Get
                Return TypedProperty(Of Boolean)("ExportMainAssemblyOnly").TypedValue
            End Get
            Set(value As Boolean)
                TypedProperty(Of Boolean)("ExportMainAssemblyOnly").TypedValue = value
            End Set
        End Property

    End Class
End Namespace

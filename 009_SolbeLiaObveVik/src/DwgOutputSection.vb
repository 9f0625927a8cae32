' Describes a DWG output section of a profile. It always reports ".dwg" as its extension and maps
' its two editable sheet settings onto the base-class overrides ExcludeSheets and ExportSheets. It
' is stored as a cw:DwgOutput element with a new GUID Id. RequiresActivatingDocument returns True
' for a parts classification, returns False when no classification is set, and otherwise defers to
' the base class.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    Public Class DwgOutputSection
        Inherits DwgDxfOutputSectionBase

#Region "Constructors"

        Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()

        End Sub

#End Region

#Region "Properties"

        <IsEditableProperty(), PropertyCategory("SheetHandling")>
        Public Property ExcludeSheetsFilter As String
            Get
                Return [Property]("ExcludeSheetsFilter").Value
            End Get
            Set(value As String)
                [Property]("ExcludeSheetsFilter").Value = value
            End Set
        End Property

        <IsEditableProperty(), PropertyCategory("DxfSettings")>
        Public Property ExportActiveSheetOnly As Boolean
            Get
                ' The getter reads CachedValue while the setter writes TypedValue on the same
                ' typed property.
                Return Me.TypedProperty(Of Boolean)("ExportActiveSheetOnly").CachedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("ExportActiveSheetOnly").TypedValue = value
            End Set
        End Property

        Public Overrides ReadOnly Property FileExtensionToUse() As String
            Get
                Return ".dwg"
            End Get
        End Property

        Public Overrides ReadOnly Property ExcludeSheets As String
            Get
                Return ExcludeSheetsFilter
            End Get
        End Property

        Public Overrides ReadOnly Property ExportSheets() As Boolean
            Get
                ' The base-class flag is driven by the user's ExportActiveSheetOnly choice.
                Return ExportActiveSheetOnly
            End Get
        End Property

#End Region

#Region "Base Class Overrides"

        Protected Overrides Function CreateElement() As XElement
            ' A new GUID is generated on every call, so each created element gets its own Id.
            Return <cw:DwgOutput Id=<%= Guid.NewGuid.ToString %>/>
        End Function

        Public Overrides Function RequiresActivatingDocument() As Boolean
            ' No classification means no activation, and the base class is not asked.
            If Classification Is Nothing Then Return False
            ' IsAssignableFrom checks the runtime type, so subclasses of
            ' PartsClassificationSection also return True. Only the classification itself is
            ' tested, not its parents.
            If GetType(PartsClassificationSection).IsAssignableFrom(Classification.GetType) = True Then Return True

            Return MyBase.RequiresActivatingDocument
        End Function

#End Region

    End Class
End Namespace

' Describes a combined PDF output in the profile. It produces .pdf files and builds its XML
' element with a fresh GUID Id. Its settings are read and written through the base class's named
' Property and TypedProperty accessors. IsSourceValid reads IncludedPdfOutputs as a
' semicolon-separated list of ids and decides from it whether a given PdfOutputSection belongs to
' the combination, so the string stored there directly drives that check.
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Partial Public Class CombinedPdfOutputSection
    Inherits PrintModeDocumentExportSection

    Public Overrides ReadOnly Property FileExtensionToUse As String
        Get
            Return ".pdf"
        End Get
    End Property

#Region "Constructors"

    Public Sub New()
    End Sub


    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(parent As ModesSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

#End Region

#Region "Create Element"

    Protected Overrides Function CreateElement() As XElement
        ' Each call generates a new GUID string for the Id, giving every newly created element its
        ' own identifier.
        Dim e As XElement = <cw:CombinedPdfOutput Id=<%= System.Guid.NewGuid().ToString() %>/>

        Return e
    End Function

#End Region

#Region "Functions"

    Public Function IsSourceValid(outputType As PdfOutputSection) As Boolean
        ' A null list is treated like an empty string, so an unset IncludedPdfOutputs falls
        ' through to the empty case below and accepts every source.
        Dim included = If(IncludedPdfOutputs, String.Empty)
        ' Empty entries are dropped, so "a;;b;" yields the two ids a and b. Entries are not
        ' trimmed, so in "a; b" the second id is " b" and would not match an Id of "b".
        Dim ids = included.Split({";"c}, StringSplitOptions.RemoveEmptyEntries).ToList
        ' An empty list means no restriction, so every output is accepted.
        If ids.Count = 0 Then Return True
        ' The match is an exact, case-sensitive string comparison against outputType.Id. A Nothing
        ' outputType would fail here, because its Id is read.
        Return ids.Contains(outputType.Id)
    End Function

#End Region

#Region "Properties"

    <IsEditableProperty()>
    <HideInEditor()>
    <PropertyCategory("Behavior")>
    Public Property ExecutablePath() As String
        Get
            Return [Property]("ExecutablePath").Value
        End Get
        Set(value As String)
            [Property]("ExecutablePath").Value = value
        End Set
    End Property

#End Region

#Region "Behavior"

    <IsEditableProperty()>
    <PropertyCategory("Behavior")>
    Public Property PurgeSourceDocuments As Boolean
        Get
            Return TypedProperty(Of Boolean)("PurgeSourceDocuments").TypedValue
        End Get
        Set(ByVal value As Boolean)
            TypedProperty(Of Boolean)("PurgeSourceDocuments").TypedValue = value
        End Set
    End Property

    <IsEditableProperty()>
    <PropertyCategory("Behavior")>
    Public Property CombineOrder As PdfCombineOrder
        Get
            Return TypedProperty(Of PdfCombineOrder)("CombineOrder").TypedValue
        End Get
        Set(value As PdfCombineOrder)
            TypedProperty(Of PdfCombineOrder)("CombineOrder").TypedValue = value
        End Set
    End Property

    <IsEditableProperty()>
    <PropertyCategory("Behavior")>
    Public Property IncludedPdfOutputs As String
        Get
            Return [Property]("IncludedPdfOutputs").Value
        End Get
        Set(value As String)
            [Property]("IncludedPdfOutputs").Value = value
        End Set
    End Property


#End Region

End Class
End Namespace

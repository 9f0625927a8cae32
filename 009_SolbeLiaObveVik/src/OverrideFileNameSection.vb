' Defines a section, placed under PrintModeDocumentExportSection, that links a classification to a
' file name definition and a directory name definition. The classification can be read two ways:
' Classification returns the resolved section, and ClassificationRef returns the raw stored
' reference text of the same "Classification" property. GetPotentialValuesFor builds the list of
' allowed classifications from the enclosing mode. ParseLegacyData uses both views to detect a
' reference that no longer resolves and hands it to the root's classifications for repair.
Imports System.Runtime.InteropServices
Imports System.Windows
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    <ParentSectionType(GetType(PrintModeDocumentExportSection))>
    Public Class OverrideFileNameSection
        Inherits UserDefinedProfileSection
        Implements IClassificationReferringSection

        ''' <summary>
        ''' Initializes a new instance of the OverrideFileNameSection class
        ''' </summary>
        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the OverrideFileNameSection class
        ''' </summary>
        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the OverrideFileNameSection class
        ''' </summary>
        Friend Sub New()
            MyBase.New
        End Sub

        <IsProfileSectionReference>
        <PropertyCategory("GeneralProperties")>
        Public Property Classification As ClassificationSectionBase Implements IClassificationReferringSection.Classification
            Get
                Return Me.TypedProperty(Of ClassificationSectionBase)("Classification").TypedValue
            End Get
            Set(value As ClassificationSectionBase)
                Me.TypedProperty(Of ClassificationSectionBase)("Classification").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Reads the raw text of the same property that Classification resolves. A non-empty value
        ''' here while Classification is Nothing means the reference points at nothing, which
        ''' ParseLegacyData checks for.
        ''' </summary>
        Public Property ClassificationRef As String Implements IClassificationReferringSection.ClassificationRef
            Get
                Return [Property]("Classification").Value
            End Get
            Set(value As String)
                [Property]("Classification").Value = value
            End Set
        End Property

        <IsProfileSectionReference>
        <PropertyCategory("GeneralProperties")>
        Public Property FileNameDefinition As FileNameDefinitionSection
            Get
                Return Me.TypedProperty(Of FileNameDefinitionSection)("FileNameDefinition").TypedValue
            End Get
            Set(value As FileNameDefinitionSection)
                Me.TypedProperty(Of FileNameDefinitionSection)("FileNameDefinition").TypedValue = value
            End Set
        End Property

        <IsProfileSectionReference>
        <PropertyCategory("GeneralProperties")>
        Public Property DirectoryNameDefinition As DirectoryNameDefinitionSection
            Get
                Return Me.TypedProperty(Of DirectoryNameDefinitionSection)("DirectoryNameDefinition").TypedValue
            End Get
            Set(value As DirectoryNameDefinitionSection)
                Me.TypedProperty(Of DirectoryNameDefinitionSection)("DirectoryNameDefinition").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Only the Classification property gets a custom list; every other property goes to the
        ''' base class.
        ''' </summary>
        Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
            If prop.PropertyInfo.Name = "Classification" Then
                Dim potentialValues = New List(Of ClassificationSectionBase)
                ' Nothing is added first, so "no classification" is always the first choice in the
                ' list.
                potentialValues.Add(Nothing)
                Dim classifications As ClassificationsSection = Nothing
                Dim parentMode = Me.FindParent(Of ModeSection)()
                ' Without a ModeSection ancestor there is no classification set to draw from, so
                ' the base class decides.
                If parentMode Is Nothing Then Return MyBase.GetPotentialValuesFor(prop)

                classifications = parentMode.GetClassifications()
                ' If the mode has no classifications section, the list holds only Nothing.
                If classifications Is Nothing Then Return potentialValues
                Dim descendants = classifications.FindChildren(Of ClassificationSectionBase)(Nothing)
                For Each candidate In descendants
                    ' A candidate qualifies when it is a DocumentClassificationSection itself or
                    ' sits anywhere beneath one. For example, a classification nested two levels
                    ' under a document classification is offered, while one under any other kind
                    ' of classification is not.
                    If candidate.FindParentOrSelf(Of DocumentClassificationSection)() IsNot Nothing Then
                        potentialValues.Add(candidate)
                    End If
                Next
                Return potentialValues
            Else
                Return MyBase.GetPotentialValuesFor(prop)
            End If
        End Function

        Protected Overrides Function CreateElement() As XElement
            Return <cw:OverrideFileName Id=<%= System.Guid.NewGuid.ToString %>/>
        End Function


        ''' <summary>
        ''' The base parsing runs first, so that both properties are populated before the
        ''' broken-reference check is made.
        ''' </summary>
        Protected Overrides Sub ParseLegacyData()
            MyBase.ParseLegacyData()

            If Me.Classification Is Nothing AndAlso Not String.IsNullOrEmpty(Me.ClassificationRef) Then
                RootSection.Classifications.TryFixBrokenClassification(Me)
            End If
        End Sub


    End Class

End Namespace

' Defines the settings that print-mode outputs share: name, description, an optional
' classification, configuration matching and sheet filtering. Values are kept in the inherited
' property store, where Classification and ClassificationRef read the same Classification entry,
' one as the resolved section and one as its raw text. Sheet filtering is driven by the
' overridable IncludeSheets and ExcludeSheets pattern lists, which are empty here, so this class
' includes every sheet and excludes none until a subclass supplies patterns. GetPotentialValuesFor
' builds the allowed values for Classification, and ParseLegacyData repairs references that do not
' resolve after loading.
Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Represents options controlling how a print mode (such as DWG/DXF or DocumentExport) produces its output.
    ''' </summary>
    Public MustInherit Class PrintModeOutputSection
        Inherits UserDefinedProfileSection
        Implements IClassificationReferringSection

        Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(parent As ModesSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Protected Sub New()
            MyBase.New()
        End Sub


        <IsEditableProperty>
        Public Property Name() As String
            Get
                Return [Property]("Name").Value
            End Get
            Set(value As String)
                [Property]("Name").Value = value
            End Set
        End Property

        <IsEditableProperty>
        Public Property Description() As String
            Get
                Return [Property]("Description").Value
            End Get
            Set(value As String)
                [Property]("Description").Value = value
            End Set
        End Property

        <IsProfileSectionReference>
        <PropertyCategory("Behavior")>
        Public Property Classification As ClassificationSectionBase Implements IClassificationReferringSection.Classification
            Get
                Return TypedProperty(Of ClassificationSectionBase)("Classification").TypedValue
            End Get
            Set(value As ClassificationSectionBase)
                TypedProperty(Of ClassificationSectionBase)("Classification").TypedValue = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("SheetHandling")>
        <Weight(10)>
        Public Property ExportMatchingConfigurationSheetOnly() As Boolean
            Get
                Return TypedProperty(Of Boolean)("ExportMatchingConfigurationSheetOnly").TypedValue
            End Get
            Set(value As Boolean)
                TypedProperty(Of Boolean)("ExportMatchingConfigurationSheetOnly").TypedValue = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("SheetHandling")>
        <Weight(30)>
        Public Property MatchConfigurationsUsingVariable As VariableSection
            Get
                Return TypedProperty(Of VariableSection)("MatchConfigurationsUsingVariable").TypedValue
            End Get
            Set(value As VariableSection)
                TypedProperty(Of VariableSection)("MatchConfigurationsUsingVariable").TypedValue = value
            End Set
        End Property


        ''' <summary>
        ''' Off by default, and subclasses that export sheets override it.
        ''' </summary>
        Public Overridable ReadOnly Property ExportSheets As Boolean
            Get
                Return False
            End Get
        End Property


        Public Overridable ReadOnly Property IncludeSheets As String
            Get
                Return String.Empty
            End Get
        End Property


        Public Overridable ReadOnly Property ExcludeSheets As String
            Get
                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' Each comma-separated entry is a VB Like pattern, so *, ? and # act as wildcards, and
        ''' both sides are lowercased, which makes the match case-insensitive. With ExcludeSheets
        ''' "Draft*, Old?" the patterns are "draft*" and "old?", so "DraftA" is excluded and
        ''' "Sheet1" is not. An empty list excludes nothing.
        ''' </summary>
        Public Function ExcludeSheet(name As String) As Boolean
            If String.IsNullOrEmpty(ExcludeSheets) Then
                Return False
            End If

            name = name.ToLowerInvariant()
            For Each s In ExcludeSheets.ToLowerInvariant().Replace(" ", "").Split(","c)
                If name Like s Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Mirrors ExcludeSheet but with the opposite empty case: no patterns means every sheet is
        ''' included. A non-empty list admits only names that match at least one pattern, so
        ''' "sheet*" admits "Sheet3" but not "Detail1".
        ''' </summary>
        Public Function IncludeSheet(name As String) As Boolean
            If String.IsNullOrEmpty(IncludeSheets) Then
                Return True
            End If

            name = name.ToLowerInvariant()
            For Each s In IncludeSheets.ToLowerInvariant().Replace(" ", "").Split(","c)
                If name Like s Then
                    Return True
                End If
            Next
            Return False
        End Function

        <IsEditableProperty>
        <PropertyCategory("SheetHandling")>
        Public Property ExcludeEmptySheets() As Boolean
            Get
                Return TypedProperty(Of Boolean)("ExcludeEmptySheets").TypedValue
            End Get
            Set(value As Boolean)
                TypedProperty(Of Boolean)("ExcludeEmptySheets").TypedValue = value
            End Set
        End Property

        Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
            If prop.PropertyInfo.Name = "Classification" Then
                Dim result As New List(Of ClassificationSectionBase)()
                ' A null entry comes first, so the choices always allow leaving the classification
                ' unset, even when no print-mode parent or classification container is found.
                result.Add(Nothing)
                Dim printModeSection As PrintModeSection = FindParent(Of PrintModeSection)()
                If printModeSection Is Nothing Then
                    Return result
                End If
                If printModeSection.GetClassifications() Is Nothing Then
                    Return result
                End If
                ' Candidates are the classification sections found under the classifications
                ' container of the nearest PrintModeSection ancestor.
                Dim classifications = printModeSection.GetClassifications().FindChildren(Of ClassificationSectionBase)()
                For Each c In classifications
                    result.Add(c)
                Next
                Return result
            Else
                Return MyBase.GetPotentialValuesFor(prop)
            End If
        End Function


        Protected Overrides Sub ParseLegacyData()
            MyBase.ParseLegacyData()
            ' Runs after the base class has loaded the data. A raw reference string that did not
            ' resolve to a section marks a broken link, and it is handed to the root's
            ' classifications for repair. An empty reference means no classification was set, so
            ' no repair is attempted.
            If Classification Is Nothing AndAlso Not String.IsNullOrEmpty(ClassificationRef) Then
                RootSection.Classifications.TryFixBrokenClassification(Me)
            End If
        End Sub


        Public Property ClassificationRef As String Implements IClassificationReferringSection.ClassificationRef
            Get
                Return [Property]("Classification").Value
            End Get
            Set(value As String)
                [Property]("Classification").Value = value
            End Set
        End Property
    End Class
End Namespace

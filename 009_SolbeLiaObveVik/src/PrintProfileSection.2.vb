Imports SolbeLia.Interfaces.Cad
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
''' <summary>
''' Represents the root of the printing part of the profile.
''' </summary>
Public Class PrintProfileSection
    Inherits SolbeLia.ObveVik.BatchModeProfileSection

    ''' <summary>
    ''' Creates a new section
    ''' </summary>
    ''' <param name="parent">The parent.</param>
    ''' <param name="serializedSection">The serialized section.</param>
    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' PdfOutput and DxfOutput child elements are loaded into the "Outputs" collection as their own
    ''' section types before the base parsing runs.
    ''' </summary>
    Protected Overrides Sub ParseLegacyData()
        Dim NS = GetXmlNamespace(cw)
        'Parse old profile elements.
        ParseLegacyData(Of PdfOutputSection)(Element.Elements(NS + "PdfOutput"), "Outputs", Nothing)
        ParseLegacyData(Of DxfOutputSection)(Element.Elements(NS + "DxfOutput"), "Outputs", Nothing)
        MyBase.ParseLegacyData()
    End Sub

    ''' <summary>
    ''' Initializes a new section.
    ''' </summary>
    ''' <param name="e"></param>
    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    ''' <summary>
    ''' Creates a new section with no parent.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Creates the XElement that will be used to store the data for this object.
    ''' </summary>
    ''' <returns></returns>
    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        ' Each new section gets a fresh GUID Id under the PrintProfile element name.
        Return <cw:PrintProfile Id=<%= Guid.NewGuid().ToString() %>/>
    End Function

#Region "Behavior"

    ''' <summary>
    ''' Gets/Sets whether printing jobs will be sent into the background, providing the ability to continue working 
    ''' and allowing the next job to be submitted while previous jobs are still running. This is the normal use 
    ''' case for most export jobs that do not require any user interaction. 
    ''' </summary>
    ''' <value><c>true</c> if pring in background; otherwise, <c>false</c>.</value>
    <IsEditableProperty()>
    <PropertyCategory("Behavior")>
    Public Property PrintInBackground As Boolean
        Get
            ' PrintInBackground, HideBackgroundProcess and MaximizeBackgroundProcess are stored
            ' independently. Nothing here clears or checks the other two when background printing
            ' is off.
            Return TypedProperty(Of Boolean)("PrintInBackground").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("PrintInBackground").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets whether the background jobs will be hidden. This works conjunctly with the <see cref="PrintInBackground"/> property.
    ''' </summary>
    ''' <value><c>true</c> if hidden; otherwise, <c>false</c>.</value>
    <PropertyCategory("Behavior")>
    <IsEditableProperty()>
    Public Property HideBackgroundProcess As Boolean
        Get
            Return TypedProperty(Of Boolean)("HideBackgroundProcess").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("HideBackgroundProcess").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets whether to force models to update as they are loaded for print or export.
    ''' </summary>
    ''' <value><c>true</c> to update models before export; otherwise, <c>false</c>.</value>
    <IsEditableProperty()>
    <PropertyCategory("Behavior")>
    Public Property ForceUpdateModels As Boolean
        Get
            Return TypedProperty(Of Boolean)("ForceUpdateModels").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("ForceUpdateModels").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other behaviour settings, this property has no IsEditableProperty or
    ''' PropertyCategory attribute.
    ''' </summary>
    Public Property MaximizeBackgroundProcess As Boolean
        Get
            Return TypedProperty(Of Boolean)("MaximizeBackgroundProcess").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("MaximizeBackgroundProcess").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets whether export job determination (statistics about the job) will occur before actually exporting elements. 
    ''' Enabling the Check Files before Exporting option will first run through the selected elements to determine the status
    ''' of the job and save it to the exports\status folder within your ProjectPath. This ensures that all files exist, 
    ''' have been updated and match the status of the selected elements.
    ''' </summary>
    ''' <value><c>true</c> if check files before export; otherwise, <c>false</c>.</value>
    <IsEditableProperty()>
    <PropertyCategory("Behavior")>
    Public Property CheckBeforePrinting As Boolean
        Get
            ' This property only stores the flag; the section itself performs no check.
            Return TypedProperty(Of Boolean)("CheckBeforePrinting").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("CheckBeforePrinting").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets an optional variable name (shared between all part numbers and profiles to be exported in this profile) 
    ''' that will keep track of exported quantities (if the source model series has several elements for a given part number). 
    ''' This field must be defined as a custom variable in the drawing/part settings. Any name is valid as long as it corresponds to
    ''' a custom variable name defined in the drawing/part.
    ''' This can typically be used to limit the number of parts exported, as a command will always return to the MaxCount argument.
    ''' </summary>
    <PropertyCategory("Behavior")>
    Public Property TotalCountVariable As VariableSection
        Get
            ' The value is held as a VariableSection rather than a variable name string, and
            ' carries no IsEditableProperty attribute.
            Return TypedProperty(Of VariableSection)("TotalCountVariable").TypedValue
        End Get
        Set(value As VariableSection)
            TypedProperty(Of VariableSection)("TotalCountVariable").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets whether the export module should include the quantity multiplier in the directory name. The final directory name will include the part count inside the parenthesis. 
    ''' This is normally set to True when using the Group By Sets and export by Set/Part Number conventions for directory naming. 
    ''' E.g. "C.28N" &amp; Counter(3,0,1) &amp; " (2x)" would evaluate to "C.2803 (2x)" when exporting quantity two (2) of part "C.2801" followed by " (2x)".
    ''' </summary>
    <IsEditableProperty()>
    <PropertyCategory("Behavior")>
    Public Property ShowCountMultiplier As Boolean
        Get
            Return TypedProperty(Of Boolean)("ShowCountMultiplier").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("ShowCountMultiplier").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the order in which export jobs will be performed.
    ''' </summary>
    ''' <value>The export order.</value>
    <PropertyCategory("Behavior")>
    <IsEditableProperty()>
    Public Property ExportOrder As ExportOrder
        Get
            Return TypedProperty(Of ExportOrder)("ExportOrder").TypedValue
        End Get
        Set(value As ExportOrder)
            TypedProperty(Of ExportOrder)("ExportOrder").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' This value is stored as a typed PartConfigurationGrouping, the same way ExportOrder is
    ''' stored.
    ''' </summary>
    <PropertyCategory("Behavior")>
    <IsEditableProperty()>
    Public Property PartConfigurationGrouping As PartConfigurationGrouping
        Get
            Return TypedProperty(Of PartConfigurationGrouping)("PartConfigurationGrouping").TypedValue
        End Get
        Set(value As PartConfigurationGrouping)
            TypedProperty(Of PartConfigurationGrouping)("PartConfigurationGrouping").TypedValue = value
        End Set
    End Property


#End Region

End Class
End Namespace

' Declares the contract for an open CAD document. It covers identity and path properties, the
' owning context, features, configurations and parameters, and operations to open, save, export,
' print, rebuild and query units and mass properties. Because it inherits IParameterSource, a
' document is itself a parameter source addressed by path, in addition to its Parameters
' dictionary. Its lifecycle is reported through the Closing, Closed, Disposed, NameChanged and
' ContextChanged events. OpenConnection and CloseConnection pair with ConnectionIsOpen.
' IDocumentInfo is a lighter description that holds only path, title and document type.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik.Activities.Api
Imports System.ComponentModel
Imports System.Dynamic

Public Interface IDocument
    Inherits IParameterSource

    Event Disposed As EventHandler

    ReadOnly Property PLMId As String

    ReadOnly Property HasUnsavedChanges As Boolean

    ReadOnly Property IsSheetMetal As Boolean

    ReadOnly Property IsWeldment As Boolean

    ReadOnly Property Context As IDocumentContext

    ReadOnly Property Type As DocumentType

    ReadOnly Property FileName As String

    ReadOnly Property FullPath As String
    ''' <summary>
    ''' Declared as a separate member from FullPath, so callers should not assume the two paths are
    ''' equal.
    ''' </summary>
    ReadOnly Property OriginalFullPath As String
    ReadOnly Property FileExtension As String

    ''' <summary>
    ''' Both the name and the IConfiguration object are exposed; Configurations maps names to the
    ''' same IConfiguration type.
    ''' </summary>
    ReadOnly Property ActiveConfigurationName As String
    ReadOnly Property ActiveConfiguration As IConfiguration

    ReadOnly Property ActiveSheet As IFeature

    ReadOnly Property IsActive As Boolean

    ReadOnly Property HasOwnWindow As Boolean

    ReadOnly Property IsViewOnly As Boolean

    ''' <summary>
    ''' The argument has the same SelectionType as ISelectionManager.SelectionFilter, and because
    ''' SelectionType members are single bits, several kinds can be combined with Or.
    ''' </summary>
    Function CreateSelectionManager(ByVal selectionFilter As SelectionType) As ISelectionManager

    ''' <summary>
    ''' Features and Configurations are keyed by string name, while Parameters is indexed by an
    ''' IParameterInfo together with an IConfiguration.
    ''' </summary>
    ReadOnly Property Features As IDictionary(Of String, IFeature)
    ReadOnly Property Parameters As IParameterDictionary
    ReadOnly Property Configurations As IDictionary(Of String, IConfiguration)

    ReadOnly Property ConnectionIsOpen As Boolean

    ReadOnly Property PropertyLinks As IEnumerable(Of IPropertyLink)

    Event ContextChanged As EventHandler(Of ContextChangedEventArgs)

    ''' <summary>
    ''' Takes the same new-context document that ContextChangedEventArgs.NewContextDocument hands to
    ''' ContextChanged handlers.
    ''' </summary>
    Sub EnforceContextChanged(ByVal newContextDocument As IDocument)

    Event NameChanged As EventHandler(Of EventArgs)

    Event Closed As EventHandler(Of EventArgs)

    Event Closing As EventHandler(Of EventArgs)

    Sub SetPageSetup(ByVal pageSettings As Drawing.Printing.PageSettings, ByVal scaleToFit As Boolean, ByVal drawingColor As DrawingColor)

    Sub PrintCurrentPage(ByVal printerSettings As Drawing.Printing.PrinterSettings)

    ''' <summary>
    ''' ConnectionIsOpen reports whether a connection opened here is still open; CloseConnection is
    ''' the matching call that ends it.
    ''' </summary>
    Sub OpenConnection(allowReadOnly As Boolean)
    Sub CloseConnection()

    Function Activate() As Boolean

    Sub Rebuild(ByVal rebuildSubAssemblies As Boolean)

    Sub SetSaveFlag()

    Sub Close()

    ''' <summary>
    ''' The flag defaults to False, so document notifications are discarded only when a caller asks
    ''' for it explicitly.
    ''' </summary>
    Sub Open(Optional discardDocumentNotifications As Boolean = False)

    Function GetReferencedDocuments() As String()
    ''' <summary>
    ''' Returns DocumentReferenceInfo entries, whereas GetReferencedDocuments returns plain strings.
    ''' </summary>
    Function GetRerefencedDoucumentInfos() As IEnumerable(Of DocumentReferenceInfo)
    ''' <summary>
    ''' The Boolean result tells whether the reference from oldPath to newPath was replaced.
    ''' </summary>
    Function ReplaceReferencedDocument(oldPath As String, newPath As String) As Boolean
    ''' <summary>
    ''' Both keys and values are strings, so the argument maps one file name to another.
    ''' </summary>
    Sub ReplaceVirtualComponentReferences(fileNames As Dictionary(Of String, String))

    Function Save() As Boolean

    Function SaveAs(ByVal fileName As String) As Boolean
    ''' <summary>
    ''' Unlike SaveAs, this returns an IDocument for the written copy instead of a Boolean.
    ''' </summary>
    Function SaveAsCopy(ByVal fileName As String) As IDocument

    ''' <summary>
    ''' Every argument after fileName is optional; dxfVersion is Nullable, so Nothing means no DXF
    ''' version is passed.
    ''' </summary>
    Function Export(ByVal fileName As String, Optional activeSheetOnly As Boolean = False, Optional dxfVersion As DxfVersion? = Nothing, Optional useMapFile As Boolean = False, Optional mapFileName As String = Nothing, Optional scaleOutput1to1 As Boolean = False) As Boolean

    ''' <summary>
    ''' Unlike Export, every argument is required here, including the include and exclude sheet
    ''' strings.
    ''' </summary>
    Function ExportPdf(ByVal fileName As String, ByVal activeSheetOnly As Boolean, ByVal includeSheets As String, ByVal excludeSheets As String, ByVal excludeEmptySheets As Boolean) As Boolean

    ''' <summary>
    ''' Returns an IO.FileInfo for the temporary file written for the named cut list item.
    ''' </summary>
    Function SaveCutListItemAsTempFile(cutListItemName As String) As IO.FileInfo

    Function CreateNativeIdentifier(ByVal feature As IFeature) As String

    Function ReplaceComponents(ByVal fileName As String, ByVal configurationName As String, ByVal replaceAllInstances As Boolean, ByVal reAttachMates As Boolean) As Boolean

    ''' <summary>
    ''' Each preference getter and setter takes an Integer preference id and an Integer opt;
    ''' IDocumentContext declares matching members without opt.
    ''' </summary>
    Function SetUserPreferenceBoolean(ByVal userPref As Integer, ByVal value As Boolean, ByVal opt As Integer) As Boolean
    Function GetUserPreferenceBoolean(ByVal userPref As Integer, ByVal opt As Integer) As Boolean
    Function SetUserPreferenceInteger(ByVal userPref As Integer, ByVal value As Integer, ByVal opt As Integer) As Boolean
    Function GetUserPreferenceInteger(ByVal userPref As Integer, ByVal opt As Integer) As Integer
    Function SetUserPreferenceDouble(ByVal userPref As Integer, ByVal value As Double, ByVal opt As Integer) As Boolean
    Function GetUserPreferenceDouble(ByVal userPref As Integer, ByVal opt As Integer) As Double
    Function SetUserPreferenceString(ByVal userPref As Integer, ByVal value As String, ByVal opt As Integer) As Boolean
    Function GetUserPreferenceString(ByVal userPref As Integer, ByVal opt As Integer) As String
    Function SetUserPreferenceTextFormat(ByVal userPref As Integer, ByVal value As TextFormat, ByVal opt As Integer) As Boolean
    Function GetUserPreferenceTextFormat(ByVal userPref As Integer, ByVal opt As Integer) As TextFormat

    ''' <summary>
    ''' The unit getters return the LengthUnit, MassUnit and VolumeUnit enums declared with
    ''' IMassProperties, in each of which Unknown is -1.
    ''' </summary>
    Function GetUnitLinear() As LengthUnit
    Function GetUnitMassPropMassLength() As LengthUnit
    Function GetUnitMassPropMass() As MassUnit
    Function GetUnitMassPropMassVolume() As VolumeUnit

    ''' <summary>
    ''' Takes a configuration name, so mass properties are asked for one configuration at a time.
    ''' </summary>
    Function GetMassProperties(ByVal configurationName As String) As IMassProperties

    Function GetFeaturesByType(ByVal type As FeatureType) As IEnumerable(Of IFeature)

    ''' <summary>
    ''' Creates an enumerator for a specific table annotation type.
    ''' </summary>
    ''' <param name="annotationType">Annotation type.</param>
    ''' <returns>
    ''' Returns the annotation table reference.
    ''' </returns>
    ''' <remarks></remarks>
    Function CreateTableAnnotationEnumerator(ByVal annotationType As TableAnnotationType) As IEnumerator(Of ITableAnnotation)

    Sub ZoomToFit()
    Sub ShowDefaultView(ByVal view As DefaultView)
    Sub ShowNamedView(ByVal viewName As String)
    Sub ActivateSheet(ByVal sheetName As String)

    Function GetNamedViewNames() As IEnumerable(Of String)

    Function GetLayerNames() As IEnumerable(Of String)

    Sub SelectById(ByVal selectionId As String, ByVal selectionTypeName As String)

    Sub ResolveLightweightComponents()

    Function GetIsVirtual() As Boolean

    ''' <summary>
    ''' Declared as opposite calls, each returning an Integer.
    ''' </summary>
    Function DisableGraphicsUpdate() As Integer
    Function EnableGraphicsUpdate() As Integer

    Function ReadRevisions() As IEnumerable(Of RevisionInfo)

    Function SavePreviewBitmap(ByVal targetPath As String) As Boolean
    ''' <summary>
    ''' SavePreviewBitmap writes to targetPath and reports success, while GetPreviewBitmapBytes
    ''' returns the image as bytes in memory.
    ''' </summary>
    Function GetPreviewBitmapBytes() As Byte()

    Sub UpdateActiveConfiguration()

    Sub UpgradeCustomProperties(upgradeAssemblyComponents As Boolean)

    ''' <summary>
    ''' Takes a CancellationToken so that the caller can stop a long read.
    ''' </summary>
    Function Read(ByVal cancellationToken As Threading.CancellationToken) As IDocument
End Interface

''' <summary>
''' Cad Document Interface
''' </summary>
Public Interface IDocumentInfo
    ''' <summary>
    ''' Path to the file.
    ''' </summary>
    ReadOnly Property Path As String

    ''' <summary>
    ''' Title of the document
    ''' </summary>
    ReadOnly Property Title As String

    ''' <summary>
    ''' Defines the type of cad document
    ''' </summary>
    ReadOnly Property Type As DocumentType
End Interface

Imports System.Xml.Linq

''' <summary>
''' Describes one selection. Which string members hold values depends on Type.
''' </summary>
Public Interface ISelectionInfo

    ReadOnly Property Type As SelectionType

    'CometR11 Automation Interface members: Added for compatibility with macros based on previous versions of the interface

    '-DOC response
    ReadOnly Property DocumentFileName As String
    ReadOnly Property DocumentReferencedConfiguration As String

    '-COMP response
    ReadOnly Property ComponentFileName As String
    ReadOnly Property ParentFeatureName As String
    ReadOnly Property ReferencedConfiguration As String

    '-FTR response
    ReadOnly Property Name As String

    '-NID response
    ReadOnly Property NativeIdentifier As String

    '-RFV response
    ReadOnly Property Value As String
    ReadOnly Property ComponentReference As String

    ''' <summary>
    ''' Returns the selection as an XElement.
    ''' </summary>
    Function ToXml() As XElement

End Interface

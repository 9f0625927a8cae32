' Represents one cut-list item of a part as a document reference, so that a body of a multibody,
' sheet-metal or weldment part can be listed like a referenced document. The constructor works out
' every value once from the item, the model path, the configuration name and the index. The
' properties then return those fields or fixed values. The item's cut-list type is mapped to an
' internal item type, and that type selects the classification flags.
Imports SolbeLia.Cad
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.swdocumentmgr
Public Class CutLisItemReference
    Inherits SolbeLia.Cad.DocumentReference
    ''' <summary>
    ''' Kept only so callers in the same assembly can reach the item through CutListItem; Dispose
    ''' clears it, and CutListItem returns Nothing after that.
    ''' </summary>
    Private _cutListItem As ISwDMCutListItem4
    Private _isSuppressed As Boolean
    Private _name, _configurationName, _path, _key As String
    Private _classificationBitmask As Interfaces.Cad.ClassificationBitmask

    Friend Sub New(ByVal cutListItem As ISwDMCutListItem4, ByVal modelPath As String, ByVal referencedConfigurationName As String, ByVal index As Integer)
        _cutListItem = cutListItem

        Dim _folder As String = System.IO.Path.GetDirectoryName(modelPath)
        Dim _filename As String = System.IO.Path.GetFileNameWithoutExtension(modelPath)
        ' Only the extension is upper-cased, so paths that differ only in extension case give the
        ' same path and key.
        Dim _fileExtension As String = System.IO.Path.GetExtension(modelPath).ToUpper
        _path = System.IO.Path.Combine(_folder, _filename & _fileExtension)
        _name = cutListItem.Name
        _configurationName = referencedConfigurationName
        _key = _name & "@" & _configurationName & "@" & System.IO.Path.GetFileName(_path)
        ' Every occurrence of _temp_ is removed, including any in the item or configuration name,
        ' so an item read from a file carrying that marker gets the same key as one read from the
        ' plain file.
        _key = _key.Replace("_temp_", "")

        _name &= "-" & index
        ' This field is never set to True in this class, so IsSuppressed always returns False.
        _isSuppressed = False
        Me.Index = index
        _classificationBitmask = GetClassificationBitmask(_cutListItem)
    End Sub

    Friend ReadOnly Property CutListItem As ISwDMCutListItem4
        Get
            Return _cutListItem
        End Get
    End Property
    Public Overrides ReadOnly Property ExcludeFromBom As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property IsSuppressed As Boolean
        Get
            Return _isSuppressed
        End Get
    End Property
    Public Overrides ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property

    Public Overrides ReadOnly Property ReferencedConfigurationName As String
        Get
            Return _configurationName
        End Get
    End Property

    Public Overrides ReadOnly Property ReferencedDocumentPath As String
        Get
            Return _path
        End Get
    End Property

    Public Overrides ReadOnly Property IsVirtual As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property IsEnvelope As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentReference As String
        Get
            Return String.Empty
        End Get
    End Property

    Public Overrides ReadOnly Property PartNumber As String
        Get
            Return String.Empty
        End Get
    End Property

    Public Overrides ReadOnly Property Key As String
        Get
            Return _key
        End Get
    End Property

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
        _cutListItem = Nothing
    End Sub


    Public Overrides ReadOnly Property ClassificationBitmask As Interfaces.Cad.ClassificationBitmask
        Get
            Return _classificationBitmask
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentDisplayState As Nullable(Of ComponentDisplayState)
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property MassProperties As IMassProperties
        Get
            'It's still unclear whether projects can use mass properties from the file system.
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Any cut-list type other than sheet metal, solid body or weldment maps to Unknown.
    ''' </summary>
    Private Shared Function GetCutListItemType(ByVal cutListItem As ISwDMCutListItem4) As CutListItemType
        Select Case cutListItem.CutlistType
            Case swDMCutListType_e.swDMCutListType_Sheetmetal
                Return CutListItemType.SheetMetal
            Case swDMCutListType_e.swDMCutListType_SolidBody
                Return CutListItemType.SolidBody
            Case swDMCutListType_e.swDMCutListType_Weldment
                Return CutListItemType.Weldment
        End Select
        Return CutListItemType.Unknown
    End Function

    ''' <summary>
    ''' The function name serves as the result variable, so each Or adds to the returned value. Body
    ''' is always set, and each known type adds Solid plus one flag: SheetMetal, WeldBodyOSolidBody
    ''' or MultiBody. An Unknown type therefore yields Body alone.
    ''' </summary>
    Private Shared Function GetClassificationBitmask(ByVal cutListItem As ISwDMCutListItem4) As Interfaces.Cad.ClassificationBitmask
        GetClassificationBitmask = Interfaces.Cad.ClassificationBitmask.Body
        Select Case GetCutListItemType(cutListItem)
            Case CutListItemType.SheetMetal
                GetClassificationBitmask = GetClassificationBitmask Or Interfaces.Cad.ClassificationBitmask.Solid
                GetClassificationBitmask = GetClassificationBitmask Or Interfaces.Cad.ClassificationBitmask.SheetMetal
            Case CutListItemType.SolidBody
                GetClassificationBitmask = GetClassificationBitmask Or Interfaces.Cad.ClassificationBitmask.Solid
                GetClassificationBitmask = GetClassificationBitmask Or Interfaces.Cad.ClassificationBitmask.WeldBodyOSolidBody
            Case CutListItemType.Weldment
                GetClassificationBitmask = GetClassificationBitmask Or Interfaces.Cad.ClassificationBitmask.Solid
                GetClassificationBitmask = GetClassificationBitmask Or Interfaces.Cad.ClassificationBitmask.MultiBody
        End Select
    End Function

    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class

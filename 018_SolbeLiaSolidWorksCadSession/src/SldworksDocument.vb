' Reads revision rows from a drawing's sheet revision tables and exposes a cut-list feature of a
' part as a document reference. GetRevisions is a lazy iterator: it queries the native drawing
' only while the caller enumerates it, so the native document must stay open until enumeration
' ends. CutLisItemReference reads everything it reports when it is constructed: name, key,
' suppression in one configuration, and classification flags. It keeps the Feature object only
' until Dispose, which drops it.
#Region "Using Statements"

Imports SolbeLia.Cad
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.SolidWorks.Common
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.IO

#End Region

Namespace SolbeLia.SolidWorks.CadSession
    Partial Public Class Document
        Inherits Global.SolbeLia.Cad.Document

#Region "Methods"
        ''' <summary>
        ''' Retrieve revision information for this document (Drawings only)
        ''' </summary>
        Public Iterator Function GetRevisions() As IEnumerable(Of RevisionInfo)
            ' Non-drawing documents and a missing native document yield an empty sequence rather
            ' than an error.
            If _nativeDocument IsNot Nothing AndAlso _nativeDocument.GetType() = swDocumentTypes_e.swDocDRAWING Then
                Dim doc As DrawingDoc = CType(_nativeDocument, DrawingDoc)
                For Each sheetName As String In CType(doc.GetSheetNames(), Array).Cast(Of String)()
                    Dim drawingSheet As Sheet = doc.Sheet(sheetName)
                    Dim table = drawingSheet.RevisionTable
                    If table IsNot Nothing Then
                        Dim tableAnnotation = CType(table, TableAnnotation)
                        Dim rowCount = tableAnnotation.RowCount
                        Dim columnCount = tableAnnotation.ColumnCount
                        Dim headerPosition = CType(tableAnnotation.GetHeaderStyle(), swTableHeaderPosition_e)
                        Dim rowIndices As IEnumerable(Of Integer)
                        If headerPosition = swTableHeaderPosition_e.swTableHeader_Top Then
                            ' With the header at the top, row 0 is skipped. For example, rowCount
                            ' 4 gives rows 1, 2, 3.
                            rowIndices = Enumerable.Range(1, rowCount - 1)
                        Else
                            ' With the header at the bottom, the last row is skipped and the rest
                            ' are read bottom-up. For example, rowCount 4 gives rows 2, 1, 0, so
                            ' the order of revisions matches the top-header case.
                            rowIndices = Enumerable.Range(0, rowCount - 1).Reverse()
                        End If
                        For Each rowNumber In rowIndices
                            Dim revision As New RevisionInfo()
                            ' Each column is matched by its revision-table type, not by its
                            ' position or title. Columns of other types are ignored, and if two
                            ' columns share a type, the later one overwrites the earlier value.
                            For colNumber = 0 To columnCount - 1
                                Dim columnText = tableAnnotation.Text2(rowNumber, colNumber, False)
                                Dim columnTitle As String = Nothing
                                Dim columnType = CType(tableAnnotation.GetColumnType3(colNumber, False, columnTitle, Nothing), swTableColumnTypes_e)
                                Select Case columnType
                                    Case swTableColumnTypes_e.swRevisionTableColumnType_Date
                                        revision.DateCreated = columnText
                                    Case swTableColumnTypes_e.swRevisionTableColumnType_Description
                                        revision.Description = columnText
                                    Case swTableColumnTypes_e.swRevisionTableColumnType_Revision
                                        revision.Name = columnText
                                    Case swTableColumnTypes_e.swRevisionTableColumnType_Approved
                                        ' The Approved column is stored as the user name.
                                        revision.UserName = columnText
                                End Select
                            Next
                            ' One RevisionInfo is yielded per data row, even if none of its
                            ' columns matched, so fields may be left at their defaults.
                            Yield revision
                        Next
                    End If
                Next
            End If
        End Function

#End Region

    End Class


    Public Class CutLisItemReference
        Inherits DocumentReference

        Friend Sub New(feature As Feature, modelPath As String, referencedConfigurationName As String, index As Integer)
            _feature = feature
            _path = modelPath
            _name = feature.Name
            _configurationName = referencedConfigurationName
            _key = $"{_name}@{_configurationName}@{Path.GetFileName(modelPath)}"
            _name = $"{_name}-{index}"
            ' Suppression is queried for the referenced configuration only. The first returned
            ' flag is used, and an empty result counts as not suppressed.
            _isSuppressed = CType(_feature.IsSuppressed2(CInt(swInConfigurationOpts_e.swSpecifyConfiguration), New String() {_configurationName}), Array).Cast(Of Boolean)().FirstOrDefault()
            ' Classification is computed once here from the feature's body folder and is not
            ' refreshed later.
            _classificationBitmask = GetClassificationBitmask(_feature)
        End Sub

        ''' <summary>
        ''' After Dispose this returns Nothing.
        ''' </summary>
        Friend ReadOnly Property Feature As Feature
            Get
                Return Me._feature
            End Get
        End Property
        Private _feature As Feature
        Private _isSuppressed As Boolean
        Private _name As String
        Private _configurationName As String
        Private _path As String
        Private _key As String

        ''' <summary>
        ''' These fixed answers mean a cut-list item is never excluded from the BOM, never virtual
        ''' or an envelope, and has an empty component reference and part number.
        ''' </summary>
        Public Overrides ReadOnly Property ExcludeFromBom As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property IsSuppressed As Boolean
            Get
                Return Me._isSuppressed
            End Get
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                Return Me._name
            End Get
        End Property

        Public Overrides ReadOnly Property ReferencedConfigurationName As String
            Get
                Return Me._configurationName
            End Get
        End Property


        Public Overrides ReadOnly Property ReferencedDocumentPath As String
            Get
                Return Me._path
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
                Return Me._key
            End Get
        End Property


        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
            ' Clearing the feature after the base dispose releases the reference to the native
            ' feature object.
            Me._feature = Nothing
        End Sub

        Private _classificationBitmask As ClassificationBitmask

        Public Overrides ReadOnly Property ClassificationBitmask As ClassificationBitmask
            Get
                Return Me._classificationBitmask
            End Get
        End Property

        ''' <summary>
        ''' There is no API to retrieve the actual component display state. However, we will use
        ''' custom properties to save the value we want, so the "component" display state will appear
        ''' to be saved (i.e. when the reference is transformed back to a legit solidworks component,
        ''' it can access that property and set the correct display state)
        ''' </summary>
        Public Overrides ReadOnly Property ComponentDisplayState As ComponentDisplayState?
            Get
                Return Nothing
            End Get
        End Property

        Public Overrides ReadOnly Property MassProperties As IMassProperties
            Get
                Return Nothing
            End Get
        End Property

        Private Shared Function GetCutListItemType(feature As Feature) As CutListItemType
            ' Features that are not body folders cannot be classified and fall through to None.
            Dim folder As BodyFolder = TryCast(feature.GetSpecificFeature2(), BodyFolder)
            If folder Is Nothing Then
                Return CutListItemType.None
            End If

            ' Weldment cut lists map to Group, solid-body cut lists to CutList, and sheet-metal
            ' cut lists to SheetMetal. Any other cut-list type is None.
            Select Case folder.GetCutListType()
                Case swCutListType_e.swWeldmentCutlist
                    Return CutListItemType.Group
                Case swCutListType_e.swSolidBodyCutList
                    Return CutListItemType.CutList
                Case swCutListType_e.swSheetmetalCutlist
                    Return CutListItemType.SheetMetal
                Case Else
                    Return CutListItemType.None
            End Select
        End Function

        Private Shared Function GetClassificationBitmask(feature As Feature) As ClassificationBitmask
            Dim result As ClassificationBitmask = 0

            ' Always a component reference
            result = result Or ClassificationBitmask.ComponentReference

            ' Each recognised cut-list type adds Multibody plus one type-specific flag. A
            ' sheet-metal item, for example, ends as ComponentReference Or Multibody Or
            ' IsSheetmetal.
            Select Case GetCutListItemType(feature)
                Case CutListItemType.Group
                    result = result Or ClassificationBitmask.Multibody Or ClassificationBitmask.IsWeldment
                Case CutListItemType.CutList
                    result = result Or ClassificationBitmask.Multibody Or ClassificationBitmask.IsMultibodyCutPartConstituent
                Case CutListItemType.SheetMetal
                    result = result Or ClassificationBitmask.Multibody Or ClassificationBitmask.IsSheetmetal
            End Select

            Return result
        End Function

        Public Overrides Function ToString() As String
            ' This returns the indexed display name, not the key.
            Return Name
        End Function
    End Class

End Namespace

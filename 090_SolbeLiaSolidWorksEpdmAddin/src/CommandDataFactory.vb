' Translates PDM command callbacks into CommandData objects whose Variables array holds typed
' entries with text values. The batch Parse walks each EdmCmdData item in order and hands it to
' the single-item Parse. That method picks a branch on the command's numeric type and reads the
' ID, long and string slots that branch expects. Branches that need file or folder details call
' CreateFileVariables or CreateFolderVariables, which look the object up in the vault carried by
' the command. Other values are copied as delivered, and every value passes through
' CreateVariable.
Imports EPDM.Interop.epdm
Imports CWSCAD = SolbeLia.SolidWorks.EpdmAddin.ObveVikService

''' <summary>
''' All members are Shared and the class holds no fields, so its methods can be called in any order.
''' </summary>
Public Class CommandDataFactory

    ''' <summary>
    ''' Returns one CommandData per item of ppoData, in the same order, built eagerly so the list is
    ''' complete on return. An empty array gives an empty list, and a Nothing array makes the For
    ''' Each throw NullReferenceException. Neither ByRef argument is reassigned.
    ''' </summary>
    Public Shared Function Parse(ByRef poCmd As EdmCmd, ByRef ppoData() As EdmCmdData) As IEnumerable(Of CWSCAD.CommandData)
        Dim cwsData As New List(Of CWSCAD.CommandData)
        For Each o In ppoData
            ' Overload resolution picks the single-item Parse because o is typed EdmCmdData. An
            ' exception thrown there, such as an InvalidCastException in the node handling, ends
            ' the whole batch and nothing already parsed is returned.
            Dim cmdData = CommandDataFactory.Parse(poCmd, o)
            If cmdData Is Nothing Then Continue For
            cwsData.Add(cmdData)
        Next
        Return cwsData
    End Function

    ''' <summary>
    ''' The value parameter is a String, so callers passing Integer IDs or Long data rely on Visual
    ''' Basic's implicit conversion; an ID of 42 is stored as "42".
    ''' </summary>
    Private Shared Function CreateVariable(type As CWSCAD.CommandVariableType, value As String) As CWSCAD.CommandVariable
        Return New CWSCAD.CommandVariable With {
                .Type = type,
                .Value = value
            }
    End Function

    ''' <summary>
    ''' Always emits FileId and ParentFolderId first, even when the lookup yields nothing. FilePath
    ''' and FileName follow only when the object casts to IEdmFile11, and the local path is
    ''' requested for parentFolderId.
    ''' </summary>
    Private Shared Function CreateFileVariables(vault As IEdmVault15, fileId As Integer, parentFolderId As Integer) As IEnumerable(Of CWSCAD.CommandVariable)
        Dim variables As New List(Of CWSCAD.CommandVariable)

        variables.Add(CreateVariable(CWSCAD.CommandVariableType.FileId, fileId))
        variables.Add(CreateVariable(CWSCAD.CommandVariableType.ParentFolderId, parentFolderId))

        Dim file = TryCast(vault.GetObject(EdmObjectType.EdmObject_File, fileId), IEdmFile11)
        If file IsNot Nothing Then
            Dim filePath As String = file.GetLocalPath(parentFolderId)
            ' Keeps only the last path segment, so a path ending in "\Parts\bracket.sldprt" yields
            ' "bracket.sldprt"; an empty path gives an empty name.
            Dim fileName As String = IO.Path.GetFileName(filePath)
            variables.Add(CreateVariable(CWSCAD.CommandVariableType.FilePath, filePath))
            variables.Add(CreateVariable(CWSCAD.CommandVariableType.FileName, fileName))
        End If

        Return variables
    End Function

    ''' <summary>
    ''' Mirrors CreateFileVariables: FolderId and ParentFolderId always come first, and FolderPath
    ''' and FolderName are added only when the object casts to IEdmFolder8.
    ''' </summary>
    Private Shared Function CreateFolderVariables(vault As IEdmVault15, folderId As Integer, parentFolderId As Integer) As IEnumerable(Of CWSCAD.CommandVariable)
        Dim variables As New List(Of CWSCAD.CommandVariable)

        variables.Add(CreateVariable(CWSCAD.CommandVariableType.FolderId, folderId))
        variables.Add(CreateVariable(CWSCAD.CommandVariableType.ParentFolderId, parentFolderId))

        Dim folder = TryCast(vault.GetObject(EdmObjectType.EdmObject_Folder, folderId), IEdmFolder8)
        If folder IsNot Nothing Then
            ' Path and name come from the folder object itself; parentFolderId is only recorded
            ' and plays no part in the lookup.
            Dim folderPath As String = folder.LocalPath
            Dim folderName As String = folder.Name
            variables.Add(CreateVariable(CWSCAD.CommandVariableType.FolderPath, folderPath))
            variables.Add(CreateVariable(CWSCAD.CommandVariableType.FolderName, folderName))

        End If

        Return variables
    End Function

    ''' <summary>
    ''' Returns a new CommandData on every normal exit; a type with no matching Case falls through
    ''' the Select and gets an empty Variables array. The meaning of each slot varies by type, so
    ''' the same field (for example mlObjectID1) is a file, folder or destination ID depending on
    ''' the branch.
    ''' </summary>
    Public Shared Function Parse(poCmd As EdmCmd, data As EdmCmdData) As CWSCAD.CommandData
        Dim cwsdata = New CWSCAD.CommandData
        Dim variables As New List(Of CWSCAD.CommandVariable)

        ' Read once and handed to every lookup below; branches that copy values raw never use it.
        Dim vault As IEdmVault15 = poCmd.mpoVault

        ' Cases match on the integer value of meCmdType, and Case lines that list several values
        ' share one slot layout.
        Select Case poCmd.meCmdType
            Case CType(1, EdmCmdType)
                ' Both a file (mlObjectID1) and a folder (mlObjectID2) may be present, each tested
                ' against zero. Each helper adds its own ParentFolderId from mlObjectID3, so a
                ' command carrying both yields that variable twice, and one carrying neither
                ' yields no variables.
                Dim parentFolderId As Integer = data.mlObjectID3
                Dim fileId As Integer = data.mlObjectID1
                Dim folderId As Integer = data.mlObjectID2

                If fileId <> 0 Then
                    variables.AddRange(CreateFileVariables(vault, fileId, parentFolderId))
                End If
                If folderId <> 0 Then
                    variables.AddRange(CreateFolderVariables(vault, folderId, parentFolderId))
                End If
            ' The file lookup runs first, so the file variables precede the workflow values in the
            ' array.
            Case CType(9, EdmCmdType), CType(10, EdmCmdType)
                Dim fileId As Integer = data.mlObjectID1
                Dim parentFolderId As Integer = data.mlObjectID2
                variables.AddRange(CreateFileVariables(vault, fileId, parentFolderId))

                variables.Add(CreateVariable(CWSCAD.CommandVariableType.TransitionId, data.mlObjectID3)) ' Unique[Long]: Workflow transition ID 
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.UserId, data.mlObjectID4))  'Long: User ID 
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.DestinationStateName, data.mbsStrData2)) 'String: New State Name 
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.SourceStateId, data.mlLongData1)) 'Long: Old (Current) State ID 
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.DestinationstateId, data.mlLongData2)) ' Long: New State ID 
                ' When mpoExtra is Nothing or not an IEdmCmdNode, TryCast gives Nothing and no
                ' node variables are added.
                Dim nodes As IEdmCmdNode = TryCast(poCmd.mpoExtra, IEdmCmdNode)  'Tree of files the command will be applied to
                If nodes IsNot Nothing Then
                    'Flag indicating whether the node is the top node or a child node 
                    Dim isTopNode As String = nodes.GetProperty(CType(1, EdmCmdNodeProp), Nothing)
                    variables.Add(CreateVariable(CWSCAD.CommandVariableType.IsTopNode, isTopNode))

                    ' DirectCast requires the property to be an Integer array, otherwise it throws
                    ' InvalidCastException. Each element becomes its own ChildFileId entry, so
                    ' three children give three entries of the same type and an empty array adds
                    ' none.
                    For Each child As Integer In DirectCast(nodes.GetProperty(CType(2, EdmCmdNodeProp), Nothing), Integer())
                        variables.Add(CreateVariable(CWSCAD.CommandVariableType.ChildFileId, child))
                    Next
                    ' Parent IDs follow the same one-entry-per-element rule and are appended after
                    ' all child IDs.
                    For Each parentId As Integer In DirectCast(nodes.GetProperty(CType(3, EdmCmdNodeProp), Nothing), Integer())
                        variables.Add(CreateVariable(CWSCAD.CommandVariableType.ParentFileId, parentId))
                    Next
                End If
            ' File variables come first, then the card values. The button command string is taken
            ' from poCmd rather than data, so every item in one batch receives the same value.
            Case CType(37, EdmCmdType)
                Dim fileId As Integer = data.mlObjectID1
                Dim parentFolderId As Integer = data.mlObjectID2
                variables.AddRange(CreateFileVariables(vault, fileId, parentFolderId))

                variables.Add(CreateVariable(CWSCAD.CommandVariableType.DataCardId, data.mlObjectID3)) ' Long: Command data card ID 
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.ActiveConfigurationName, data.mbsStrData1)) 'String: File's active configuration name, if applicable 
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.CardFlag, data.mlLongData1)) 'Long: Command data card flag
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.CardControlId, data.mlLongData2)) 'Long: Unique Control ID for the command data card 
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.CardButtonCommandString, poCmd.mbsComment)) 'String: Command being invoked 
            Case CType(38, EdmCmdType)
                Throw New NotImplementedException()
            Case CType(39, EdmCmdType)
                Throw New NotImplementedException()
            ' No vault lookup: IDs and path are copied as delivered. NetworkSharingLink carries
            ' the raw long as text (for example "1"), unlike IsRecursiveLabel further down, which
            ' is turned into True or False.
            Case CType(11, EdmCmdType)
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.ParentFolderId, data.mlObjectID1)) 'Integer: Parent folder ID 
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.FilePath, data.mbsStrData1))  'String: New local path 
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.NetworkSharingLink, data.mlLongData1)) 'Boolean: Whether this folder is shared externally through a link 
            ' The ID slots are reversed relative to most file cases: the file is in mlObjectID2
            ' and its parent folder in mlObjectID1.
            Case CType(12, EdmCmdType)
                Dim fileId As Integer = data.mlObjectID2
                Dim parentFolderId As Integer = data.mlObjectID1
                variables.AddRange(CreateFileVariables(vault, fileId, parentFolderId))

                variables.Add(CreateVariable(CWSCAD.CommandVariableType.NetworkSharingLink, data.mlLongData1)) 'Boolean: Whether this file is shared externally through a link 
            ' Only the parent folder and the new path are recorded; mlObjectID1 and mlObjectID2
            ' are not read for this type.
            Case CType(27, EdmCmdType)
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.ParentFolderId, data.mlObjectID3)) 'Integer: Parent folder ID 
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.FolderPath, data.mbsStrData1))  'String: New local path 
            Case CType(28, EdmCmdType)
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.FolderId, data.mlObjectID1)) 'Integer: Folder ID 
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.ParentFolderId, data.mlObjectID3))  'Integer: Parent folder ID 
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.FolderPath, data.mbsStrData1))  'String: New local path 
            ' File in mlObjectID2, parent in mlObjectID3, destination folder in mlObjectID1; the
            ' destination path comes from the second string slot.
            Case CType(19, EdmCmdType), CType(20, EdmCmdType)
                Dim fileId As Integer = data.mlObjectID2
                Dim parentFolderId As Integer = data.mlObjectID3
                variables.AddRange(CreateFileVariables(vault, fileId, parentFolderId))
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.DestinationFolderId, data.mlObjectID1))  'Integer: Destination Folder Id 
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.DestinationFolderPath, data.mbsStrData2)) 'String: Local destination path 
            ' The folder ID sits in mlObjectID2 here, and the folder values are copied raw without
            ' a lookup.
            Case CType(35, EdmCmdType)
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.FolderId, data.mlObjectID2)) '(Integer: Folder ID )
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.DestinationParentFolderId, data.mlObjectID3)) '(Integer: Parent destination folder Id )
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.DestinationFolderPath, data.mbsStrData1)) '(String: Destination Local path)
            ' Same layout as the previous case, plus the destination folder ID from mlObjectID1.
            Case CType(36, EdmCmdType)
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.DestinationFolderId, data.mlObjectID1)) ' Integer: Destination Folder Id 
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.FolderId, data.mlObjectID2)) ' Integer: Folder ID 
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.DestinationParentFolderId, data.mlObjectID3)) ' Integer: Parent destination folder Id 
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.DestinationFolderPath, data.mbsStrData1))  'String: Local destination path 
            Case CType(13, EdmCmdType)
                Dim fileId As Integer = data.mlObjectID1
                Dim parentFolderId As Integer = data.mlObjectID2
                variables.AddRange(CreateFileVariables(vault, fileId, parentFolderId))
            ' The second ID is recorded as ParentFileId, not ParentFolderId. No lookup is made, so
            ' FilePath is the string from data.
            Case CType(14, EdmCmdType)
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.FileId, data.mlObjectID1))
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.ParentFileId, data.mlObjectID2))
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.FilePath, data.mbsStrData1)) 'String: Local file path 
            Case CType(30, EdmCmdType)
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.FolderId, data.mlObjectID1))
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.FolderPath, data.mbsStrData1))
            ' FileVersion is the raw mlLongData1 as text, and DestinationFilePath is the first
            ' string slot.
            Case CType(25, EdmCmdType), CType(26, EdmCmdType)
                Dim fileId As Integer = data.mlObjectID1
                Dim parentFolderId As Integer = data.mlObjectID2
                variables.AddRange(CreateFileVariables(vault, fileId, parentFolderId))

                variables.Add(CreateVariable(CWSCAD.CommandVariableType.DestinationFilePath, data.mbsStrData1))
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.FileVersion, data.mlLongData1))
            ' Like cases 5/6, 7/8 and 13, these emit only what CreateFileVariables gives: the two
            ' IDs always, plus path and name when the file resolves.
            Case CType(3, EdmCmdType), CType(4, EdmCmdType)
                Dim fileId As Integer = data.mlObjectID1
                Dim parentFolderId As Integer = data.mlObjectID2
                variables.AddRange(CreateFileVariables(vault, fileId, parentFolderId))
            Case CType(21, EdmCmdType), CType(22, EdmCmdType)
                'Integer: File ID (original file if rollback) 
                Dim fileId As Integer = data.mlObjectID1
                Dim parentFolderId As Integer = data.mlObjectID2
                variables.AddRange(CreateFileVariables(vault, fileId, parentFolderId))

                variables.Add(CreateVariable(CWSCAD.CommandVariableType.DestinationFolderId, data.mlObjectID3))   'Integer: New parent folder ID 
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.DestinationFilePath, data.mbsStrData2))  'String: New local file path 
            ' The ID is resolved only as a folder, so FolderPath and FolderName appear only when
            ' the lookup yields an IEdmFolder8.
            Case CType(33, EdmCmdType), CType(34, EdmCmdType)
                'Integer: Folder or file ID 
                Dim folderId As Integer = data.mlObjectID1
                Dim parentFolderId As Integer = data.mlObjectID2
                variables.AddRange(CreateFolderVariables(vault, folderId, parentFolderId))
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.DestinationParentFolderId, data.mlObjectID3))  'Integer: Parent folder of deleted obj 
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.DestinationFolderPath, data.mbsStrData2))
            ' The looked-up FileName and the two name strings from data come from separate
            ' sources, and all three are kept.
            Case CType(15, EdmCmdType), CType(16, EdmCmdType)
                'Integer: File id 
                Dim fileId As Integer = data.mlObjectID1
                Dim parentFolderId As Integer = data.mlObjectID2
                variables.AddRange(CreateFileVariables(vault, fileId, parentFolderId))
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.OldName, data.mbsStrData1)) 'String: Old file name 
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.NewName, data.mbsStrData2))  'String: New file name 
            Case CType(31, EdmCmdType), CType(32, EdmCmdType)
                'Integer: Folder id 
                Dim folderId As Integer = data.mlObjectID1
                Dim parentFolderId As Integer = data.mlObjectID2
                variables.AddRange(CreateFolderVariables(vault, folderId, parentFolderId))
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.OldName, data.mbsStrData1)) 'String: Old folder name 
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.NewName, data.mbsStrData2))  'String: New folder name 
            ' The new parent goes in as DestinationFolderId from mlObjectID3, alongside the
            ' current ParentFolderId from mlObjectID2.
            Case CType(17, EdmCmdType), CType(18, EdmCmdType)
                'Integer: File ID 
                Dim fileId As Integer = data.mlObjectID1
                Dim parentFolderId As Integer = data.mlObjectID2
                variables.AddRange(CreateFileVariables(vault, fileId, parentFolderId))

                variables.Add(CreateVariable(CWSCAD.CommandVariableType.DestinationFolderId, data.mlObjectID3)) 'Integer: New parent folder ID 
            Case CType(7, EdmCmdType), CType(8, EdmCmdType)
                'Integer: File ID 
                Dim fileId As Integer = data.mlObjectID1
                Dim parentFolderId As Integer = data.mlObjectID2
                variables.AddRange(CreateFileVariables(vault, fileId, parentFolderId))
            Case CType(5, EdmCmdType), CType(6, EdmCmdType)
                'Integer: File ID 
                Dim fileId As Integer = data.mlObjectID1
                Dim parentFolderId As Integer = data.mlObjectID2
                variables.AddRange(CreateFileVariables(vault, fileId, parentFolderId))
            ' mlObjectID2 decides the shape. When it is zero, mlObjectID1 is looked up as a folder
            ' and ParentFolderId is recorded as 0. Otherwise mlObjectID1 is looked up as a file in
            ' that folder, and the configuration name from mbsStrData2 is added.
            Case CType(43, EdmCmdType), CType(44, EdmCmdType)
                Dim folderId As Integer = data.mlObjectID2
                If folderId = 0 Then
                    Dim fileId As Integer = data.mlObjectID1
                    variables.AddRange(CreateFolderVariables(vault, fileId, folderId))

                Else
                    Dim fileId As Integer = data.mlObjectID1
                    variables.AddRange(CreateFileVariables(vault, fileId, folderId))
                    variables.Add(CreateVariable(CWSCAD.CommandVariableType.ActiveConfigurationName, data.mbsStrData2))
                End If
            Case CType(46, EdmCmdType), CType(47, EdmCmdType)
                Dim fileOrFolderId As Integer = data.mlObjectID1
                Dim path As String = data.mbsStrData2
                Dim parentFolderId As Integer = data.mlObjectID2
                ' Example: ID1 = 0 and ID2 = 7 give FileId "0", FolderId "7" and FolderPath from
                ' mbsStrData2.
                If fileOrFolderId = 0 Then
                    variables.Add(CreateVariable(CWSCAD.CommandVariableType.FileId, fileOrFolderId))
                    variables.Add(CreateVariable(CWSCAD.CommandVariableType.FolderId, parentFolderId))
                    variables.Add(CreateVariable(CWSCAD.CommandVariableType.FolderPath, path))
                Else
                    ' Example: ID1 = 42 and ID2 = 7 give the looked-up file variables plus a
                    ' second FilePath from mbsStrData2. When ID2 is 0 or negative, the lookup is
                    ' skipped and mbsStrData2 is recorded as FileName.
                    If parentFolderId > 0 Then
                        variables.AddRange(CreateFileVariables(vault, fileOrFolderId, parentFolderId))
                        variables.Add(CreateVariable(CWSCAD.CommandVariableType.FilePath, path))
                    Else
                        variables.Add(CreateVariable(CWSCAD.CommandVariableType.FileName, path))
                        variables.Add(CreateVariable(CWSCAD.CommandVariableType.FileId, fileOrFolderId))
                        variables.Add(CreateVariable(CWSCAD.CommandVariableType.ParentFolderId, parentFolderId))
                    End If
                End If
                ' The label values are appended for all three shapes above, after the file or
                ' folder values.
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.LabelName, data.mbsStrData1)) 'String: Label value 
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.LabelId, data.mlObjectID3)) 'Integer: Label value object ID 
                ' Any non-zero long counts as recursive, so 1 and -1 both give "True". The
                ' invariant culture keeps the text "True" or "False" whatever the user's locale.
                Dim IsRecursiveLabel As Boolean = If(data.mlLongData1 = 0, False, True)
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.IsRecursiveLabel, IsRecursiveLabel.ToString(System.Globalization.CultureInfo.InvariantCulture)))  'Boolean: Whether this is a recursive label command 
            ' Label-only cases: the label ID here is in mlObjectID1, not mlObjectID3 as in cases
            ' 46 and 47.
            Case CType(48, EdmCmdType), CType(49, EdmCmdType), CType(50, EdmCmdType), CType(51, EdmCmdType)
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.LabelId, data.mlObjectID1)) 'Integer: Label value object ID 
                variables.Add(CreateVariable(CWSCAD.CommandVariableType.LabelName, data.mbsStrData1))   'String: Label value 
        End Select

        ' ToArray copies the list into the fixed array that the result carries.
        cwsdata.Variables = variables.ToArray
        Return cwsdata
    End Function
End Class

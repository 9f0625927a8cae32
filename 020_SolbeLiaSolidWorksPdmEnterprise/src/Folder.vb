' Wraps a vault folder object so callers can list its files and subfolders, read and write its
' card variables, add local files to it and run a template on it. The folder members reach the
' underlying object through the Reference property, and every File or Folder wrapper created here
' shares this wrapper's Vault. CallBackDummy is the callback that the add-files call requires: it
' accepts each progress step and sends messages to trace output instead of prompting anyone.
Imports System
Imports System.Collections.Generic
Imports System.Text

Imports EPDM.Interop.epdm

<CLSCompliant(False)> _
Public Class Folder
    Inherits EpdmObject
    Implements ObveVik.Activities.Api.IEpdmFolder
    Implements Interfaces.Cad.IVaultFolder

    ''' <summary>
    ''' Shadows the untyped base reference with a typed view. The constructor only accepts
    ''' IEdmFolder8, so the DirectCast holds for every instance built through it.
    ''' </summary>
    Public Overloads ReadOnly Property Reference() As IEdmFolder8
        Get
            Return DirectCast(MyBase.Reference, IEdmFolder8)
        End Get
    End Property

    ''' <summary>
    ''' Turns each path into one EdmAddFileInfo with zero flags, zero ids and an empty new name,
    ''' then adds the whole batch in a single call. An empty sequence produces an empty array.
    ''' </summary>
    Public Sub AddFiles(files As IEnumerable(Of String)) Implements Interfaces.Cad.IVaultFolder.AddFiles
        ' Convert paths to edmAddFileInfo array
        Dim fileInfoList = New List (Of EdmAddFileInfo)()

        For Each path In files
            Dim newFileInfo As New EdmAddFileInfo()
            newFileInfo.mbsPath = path
            newFileInfo.mlEdmAddFlags = 0
            newFileInfo.mlFileID = 0
            newFileInfo.mlSrcDocumentID = 0
            newFileInfo.mlSrcProjectID = 0
            newFileInfo.mbsNewName = ""
            fileInfoList.Add (newFileInfo)
        Next

        Dim fileInfoArray As EdmAddFileInfo() = fileInfoList.ToArray ()
        Dim callBack As New CallBackDummy

        ' The first argument is the parent window handle, and 0 means no window. Any message
        ' raised during the add goes to the dummy callback, which answers OK.
        Reference.AddFiles(0, fileInfoArray, callBack)

    End Sub

#Region "Interface IEpdmFolder"
    Public ReadOnly Property Name() As String Implements ObveVik.Activities.Api.IEpdmFolder.Name, Interfaces.Cad.IVaultFolder.Name
        Get
            Return Reference.Name
        End Get
    End Property

    Public ReadOnly Property LocalPath() As String Implements ObveVik.Activities.Api.IEpdmFolder.LocalPath, Interfaces.Cad.IVaultFolder.LocalPath
        Get
            Return Reference.LocalPath
        End Get
    End Property
#End Region ' Interface IEpdmFolder


    Public Sub New(folder As IEdmFolder8, vault As Vault)
        MyBase.New(folder, vault)
    End Sub 'New

    ''' <summary>
    ''' Builds a new list on every read by walking the folder's file positions. The loop ends only
    ''' because GetNextFile advances pos until it is null. An empty folder yields an empty list.
    ''' </summary>
    Public ReadOnly Property Files() As IEnumerable(Of File)
        Get
            Dim list As New List(Of File)()
            Dim pos = Reference.GetFirstFilePosition()
            While Not pos.IsNull
                Dim nextFile = Reference.GetNextFile(pos)
                list.Add(New File(nextFile, Me.Vault))
            End While
            Return list
        End Get
    End Property

    ''' <summary>
    ''' Uses the same position walk as Files, over subfolders, and builds a new list of wrappers on
    ''' each read.
    ''' </summary>
    Public ReadOnly Property Folders() As IEnumerable(Of Folder)
        Get
            Dim list As New List(Of Folder)()
            Dim pos = Reference.GetFirstSubFolderPosition()
            While Not pos.IsNull
                Dim nextFolder = Reference.GetNextSubFolder(pos)
                Dim newFolder = New Folder(nextFolder, Me.Vault)
                list.Add(newFolder)
            End While
            Return list
        End Get
    End Property

    ''' <summary>
    ''' Reads the folder's card value for the variable's name with an empty configuration. When
    ''' GetVar fails, an EpdmException naming the variable is thrown. CStr turns a Nothing value
    ''' into an empty string and throws if the value cannot be converted.
    ''' </summary>
    Public Function GetVariableValue(variable As Variable) As String
        Dim val As String
        ' The compiled value containing the variable value (can have different data types).
        Dim value As Object = Nothing
        Dim name As String

        ' Assigning the folder to this type casts it to its variable enumerator interface, which
        ' is where GetVar lives.
        Dim varRef As IEdmEnumeratorVariable5 = Reference
        name = variable.Name

        ' Get the value.
        If varRef.GetVar(name, "", value) Then
            val = CStr(value)
        Else
            Dim sb As New StringBuilder
            sb.AppendLine(String.Format ("Could not read value from folder variable: {0}", name))
            Throw New EpdmException(sb.ToString ())
        End If
        Return val
    End Function

    ''' <summary>
    ''' Wraps the single value in a one-element array so that both paths share the same write loop.
    ''' </summary>
    Public Sub SetVariableValue(value As VariableValueInfo)
        SetVariableValues(New VariableValueInfo() {value})
    End Sub

    ''' <summary>
    ''' Writes the values in sequence order through SetVar, each with its own configuration. An
    ''' empty sequence writes nothing.
    ''' </summary>
    Public Sub SetVariableValues(values As IEnumerable(Of VariableValueInfo))
        Dim enumVar As IEdmEnumeratorVariable5 = Reference
        For Each val In values
            enumVar.SetVar(val.Variable.Name, val.Configuration, val.Value)
        Next
    End Sub

#Region "IEdmFolder9"
    ''' <summary>
    ''' Executes the specified template on the object. 
    ''' </summary>
    ''' <param name="name">Menu name of the template to execute.</param>
    ''' <remarks>
    ''' The specified template will be executed on the folder without configuration. Return value
    ''' of the template is ignored.
    ''' </remarks>
    Public Sub ExecuteTemplate(name As String)
        ' A null, empty or blank name does nothing. Templates are matched on their menu string
        ' ignoring case, and the first match wins. If nothing matches, or the match is not an
        ' IEdmTemplate53, nothing runs and no error is raised.
        If Not String.IsNullOrWhiteSpace(name) Then
            Dim tempMgr As IEdmTemplateMgr5
            tempMgr = TryCast(Vault.Vault15.CreateUtility(EdmUtility.EdmUtil_TemplateMgr), IEdmTemplateMgr5)
            Dim pos = tempMgr.GetFirstTemplatePosition()
            Dim template As IEdmTemplate53 = Nothing
            While Not pos.IsNull
                Dim t = tempMgr.GetNextTemplate(pos)
                If String.Equals(name, t.GetMenuString (), StringComparison.InvariantCultureIgnoreCase) Then
                    template = TryCast(t, IEdmTemplate53)
                    Exit While
                End If
            End While
            If Not template Is Nothing Then
                ' Runs the template with no parent window and with this folder's id as the target.
                template.Run(0, Me.Id)
            End If
        End If
    End Sub
#End Region ' IEdmFolder9
End Class

''' <summary>
''' Lets AddFiles run without user interaction. Range and status calls do nothing, SetProgress
''' returns True for every call, and each message box text goes to trace output and is answered OK.
''' </summary>
<CLSCompliant(False)> _
Public Class CallBackDummy
    Implements IEdmCallback6

    Public Sub SetProgressRange(ByVal lBarIndex As Integer, ByVal lMax As Integer) Implements IEdmCallback6.SetProgressRange
    End Sub 'SetProgressRange

    Public Function SetProgress(ByVal lBarIndex As Integer, ByVal lPos As Integer, ByVal bsMsg As String) As Boolean Implements IEdmCallback6.SetProgress
        Return True
    End Function 'SetProgress

    Public Sub SetStatusMessage(ByVal lBarIndex As Integer, ByVal bsMessage As String) Implements IEdmCallback6.SetStatusMessage
    End Sub 'SetStatusMessage

    Public Function MsgBox(ByVal lParentWnd As Integer, ByVal lMsgID As Integer, ByVal bsMsg As String, Optional ByVal eType As EdmMBoxType = 0) As EdmMBoxResult Implements IEdmCallback6.MsgBox
        System.Diagnostics.Trace.WriteLine(bsMsg)

        Return EdmMBoxResult.EdmMbr_Ok
    End Function 'MsgBox


    Public Sub Resolve(ByVal lParentWnd As Integer, ByRef ppoItems() As EdmCmdData) Implements IEdmCallback6.Resolve
        ' Not used.
    End Sub
End Class

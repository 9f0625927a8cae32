Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application
Imports SolbeLia.ObveVik.Activities

Namespace SolbeLia.ObveVik

    Partial Public Class Application

        ''' <summary>
        ''' A rename the host applies when the CAD system saves a document as another file: the
        ''' document's file name, the name it is saved under and the variable values the new name
        ''' was built from.
        ''' </summary>
        Public Class SaveAsDefinition

            Public Sub New(oldFileName As String, newFileName As String)
                Me.OldFileName = oldFileName
                Me.NewFileName = newFileName
                VariableValues = New Dictionary(Of String, Object)
            End Sub

            Public ReadOnly Property OldFileName As String
            Public ReadOnly Property NewFileName As String
            Public Property VariableValues As Dictionary(Of String, Object)

        End Class

        Private ReadOnly _saveAsDefinitions As New Dictionary(Of String, SaveAsDefinition)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>
        ''' Puts the definition in force for its document, in place of one the document had.
        ''' </summary>
        Public Sub SetSaveAsDefinition(definition As SaveAsDefinition)
            SyncLock _saveAsDefinitions
                _saveAsDefinitions(If(definition.OldFileName, String.Empty)) = definition
            End SyncLock
        End Sub

        Public Sub ClearSaveAsDefinitions()
            SyncLock _saveAsDefinitions
                _saveAsDefinitions.Clear()
            End SyncLock
        End Sub

        ''' <summary>
        ''' The new file and folder name of the active document by the profile's rules, in the
        ''' active document mode (the save-as mode). Nothing without such a mode or a document.
        ''' </summary>
        Public Function GenerateSaveAsFilename() As FileNameResult
            Dim mode = TryCast(ActiveMode, DocumentManagerMode)
            Dim row = mode?.GetActiveDocumentRow()
            If row Is Nothing Then Return Nothing
            Return mode.GenerateFileName(row, True, False, Nothing, Nothing, Nothing, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' True while the document events are turned off, so the host leaves the CAD system's
        ''' commands to the running workflow.
        ''' </summary>
        Public Property IgnoreDocumentEvents As Boolean

        ''' <summary>
        ''' Activates the home mode at once, without asking the active mode to keep its changes;
        ''' synchronizeLists tells the home mode whether to synchronize the profile's lists.
        ''' </summary>
        Public Sub ActivateHomeModeImmediately(synchronizeLists As Boolean)
            ActivateMode(New ApplicationModeDescriptor(Me, GetType(HomeMode)), New Object() {synchronizeLists})
        End Sub

        ''' <summary>
        ''' The host is closing: no further queued task runs against it.
        ''' </summary>
        Public Sub NotifyHostTerminated()
            IsPaused = True
        End Sub

        ''' <summary>
        ''' Starts the usage session of the program or add-in, recorded under the application's key\UsageRecorder.
        ''' </summary>
        Public Shared Sub InitializeUsageProxy(entryPoint As String, version As Version, hostName As String, hostVersion As String)
            UsageProxy.ObveVik6.UsageRecorder.Initialize(RegistryKeyName & "\UsageRecorder", New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(GetType(Application).Assembly))
            UsageProxy.ObveVik6.BeginSession(entryPoint, version, hostName, hostVersion)
        End Sub

        Public Shared Sub TerminateUsageProxy()
            UsageProxy.ObveVik6.EndSession()
        End Sub

    End Class

End Namespace

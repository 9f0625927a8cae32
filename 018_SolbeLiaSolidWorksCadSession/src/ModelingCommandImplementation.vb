' Provides the shared base for SolidWorks modeling commands, plus the root exception types they
' raise. Each command keeps the DocumentContext given at construction, and GetActiveModel uses it
' to choose the document to act on. SelectById and IsPotentialFeatureName are shared helpers for
' selection names of the form Name@Owner. ModelingException is the abstract root for modeling
' failures, and NoActiveDocumentException is raised when no document can be found.
Imports SolbeLia.Cad
Imports SolidWorks.Interop

Namespace SolbeLia.SolidWorks.CadSession
Public MustInherit Class ModelingCommandImplementation(Of T As {SolbeLia.Interfaces.Cad.Command})
    Inherits SolbeLia.Interfaces.Cad.TypedCommandImplementation(Of T)
    Private _context As DocumentContext

    Protected Sub New(info As T, context As DocumentContext)
        MyBase.New(info)
        _context = context
    End Sub

    Public ReadOnly Property Context As DocumentContext
        Get
            Return _context
        End Get
    End Property

    <CLSCompliant(False)>
    Protected Function GetActiveModel() As SldWorks.ModelDoc2
        Dim model As SldWorks.ModelDoc2
        Dim executionContext As SolbeLia.Interfaces.Cad.ICommandExecutionContext = Context.ExecutionContext
        If executionContext IsNot Nothing AndAlso executionContext.ActiveDocumentName IsNot Nothing Then
            Dim activeDocument As SldWorks.ModelDoc2 = Context.SolidWorks.GetOpenDocument(executionContext.ActiveDocumentName)
            If activeDocument IsNot Nothing Then
                model = activeDocument
                Return model
            End If
        End If
        model = CType(Context.SolidWorks.ActiveDoc, SldWorks.ModelDoc2)
        Return model
    End Function

    ''' <summary>
    ''' Selects one object by name and type string at a zero point with Append False, so it replaces
    ''' the current selection. Returns whether the selection succeeded.
    ''' </summary>
    Friend Shared Function SelectById(model As SldWorks.ModelDoc2, objectName As String, objectType As String) As Boolean
        Dim selected As Boolean = model.Extension.SelectByID2(objectName, objectType, 0, 0, 0, False, 0, Nothing, 0)
        Return selected
    End Function

    ''' <summary>
    ''' Returns True for a non-empty name without "@". With "@", the name must have no "/" and one
    ''' or two "@", or have exactly two "@" before its first "/". Examples: "Sketch1" and
    ''' "O1@Bolt-1@Frame" give True, while "D1@Sketch1@Part@Asm" and "" give False.
    ''' </summary>
    Friend Shared Function IsPotentialFeatureName(objectName As String) As Boolean
        If Len(objectName) > 0 Then
            If InStr(1, objectName, "@") > 0 Then
                ' dimension names can be a challenge to parse...
                'SELECTION OF WRONG OBJECT TYPE: Dimension name selection sometimes fails.
                'Example: D1@Sketch1@PartName@AssemblyName;        O1@ComponentName@AssemblyName;
                'original code was also matching strings like O1@FaceName@FolderName@PartName@AssemblyName
                'or O1@MirrorFaceName@MirrorFolderName@MirrorPartName@MirrorAssemblyName@FaceName@FolderName@PartName@AssemblyName
                'this is component object name selection
                Dim tempObjects() As String = Split(objectName, "/") 'cut mirror info out, we know this is a dimension and we don't want that info

                ' UBound 0 means Split found no "/" and returned the whole name as one element.
                If UBound(tempObjects) = 0 Then    'no "/" in name
                    tempObjects = Split(objectName, "@")
                    If UBound(tempObjects) = 1 Or UBound(tempObjects) = 2 Then 'ComponentName@AssemblyName or O1@ComponentName@AssemblyName
                        Return True
                    End If
                Else 'there is a "/" in name (implies mirror)
                    ' Only the text before the first "/" is counted. Example: "A@B@C/X@Y" splits
                    ' into three parts, UBound is 2, so the result is True.
                    tempObjects = Split(tempObjects(0), "@") 'use array position [0] to get rid of mirror info
                    If UBound(tempObjects) = 2 Then    'O1@FolderName@PartName@AssemblyName
                        Return True
                    End If
                End If
            Else
                Return True
            End If
        End If
        Return False
    End Function

End Class

''' <summary>
''' Abstract root for modeling failures. Its constructors are protected, so only derived types are
''' raised.
''' </summary>
<Serializable>
Public MustInherit Class ModelingException
    Inherits Exception
    Protected Sub New()
        MyBase.New()
    End Sub

    Protected Sub New(message As String)
        MyBase.New(message)
    End Sub

    Protected Sub New(message As String, inner As Exception)
        MyBase.New(message, inner)
    End Sub

    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub
End Class

''' <summary>
''' Thrown by commands when GetActiveModel returns Nothing; it carries no message or data of its
''' own.
''' </summary>
<Serializable>
Public Class NoActiveDocumentException
    Inherits ModelingException

    Public Sub New()
        MyBase.New
    End Sub

    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub
End Class
End Namespace

' Replaces, inside one document, a referenced file with another by passing three paths to the
' SolidWorks application. Relative paths are first resolved against the command's source root
' directory, and each resolved path must then be non-empty before the call is made. A failed
' replacement raises ReplaceReferenceFailedException, which carries all three resolved paths and
' keeps them across serialization.
Namespace SolbeLia.SolidWorks.CadSession
Public Class ReplaceReferenceCommandImplementation
    Inherits ModelingCommandImplementation(Of SolbeLia.Interfaces.Cad.ReplaceReferenceCommand)

    Friend Sub New(info As SolbeLia.Interfaces.Cad.ReplaceReferenceCommand, context As Cad.DocumentContext)
        MyBase.New(info, context)
    End Sub
    ''' <summary>
    ''' Rooted paths, empty strings and Nothing pass through unchanged. A relative path is joined to
    ''' Command.SourceInfo.RootDirectoryName. Example: "Parts\Bolt.sldprt" with root "C:\Job"
    ''' becomes "C:\Job\Parts\Bolt.sldprt".
    ''' </summary>
    Private Function ResolvePath(path As String) As String
        If String.IsNullOrEmpty(path) OrElse System.IO.Path.IsPathRooted(path) Then
            Return path
        Else
            Return System.IO.Path.Combine(Command.SourceInfo.RootDirectoryName, path)
        End If
    End Function
    Public Overrides Sub Execute(token As Threading.CancellationToken)
        'This is a copy of SWL Macro "ReferencedDocumentSwapPath.swb"
        Dim pszDocReferencing As String = ResolvePath(Command.ReferencingDocument)
        Dim pszDocReferenced As String = ResolvePath(Command.ReferencedDocument)
        Dim pszNewRef As String = ResolvePath(Command.NewReference)

        ' Validation runs after resolution. Because ResolvePath returns empty input unchanged, a
        ' missing argument is still caught here.
        If String.IsNullOrEmpty(pszDocReferencing) Then
            Throw New ArgumentException("ReferencingDocument must not be empty.")
        End If
        If String.IsNullOrEmpty(pszDocReferenced) Then
            Throw New ArgumentException("ReferencedDocument must not be empty.")
        End If
        If String.IsNullOrEmpty(pszNewRef) Then
            Throw New ArgumentException("NewReference must not be empty.")
        End If

        ' No document is opened or selected by this command. The application performs the swap by
        ' path and reports only success or failure.
        If Not Context.SolidWorks.ReplaceReferencedDocument(pszDocReferencing, pszDocReferenced, pszNewRef) Then
            Throw New ReplaceReferenceFailedException("Replacing referenced document failed.", pszDocReferencing, pszDocReferenced, pszNewRef)
        End If
    End Sub
End Class

''' <summary>
''' Keeps the three paths as Execute resolved them. The keys written in GetObjectData must match
''' those read in the serialization constructor.
''' </summary>
<Serializable>
Public Class ReplaceReferenceFailedException
    Inherits Exception
    Private _referencingDocument As String
    Private _referencedDocument As String
    Private _newReference As String

    Public Sub New(message As String, referencingDocument As String, referencedDocument As String, newReference As String)

        MyBase.New(message)
        _referencingDocument = referencingDocument
        _referencedDocument = referencedDocument
        _newReference = newReference
    End Sub

    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
        _referencingDocument = info.GetString("ReferencingDocument")
        _referencedDocument = info.GetString("ReferencedDocument")
        _newReference = info.GetString("NewReference")
    End Sub

    Public ReadOnly Property ReferencingDocument As String
        Get
            Return _referencingDocument
        End Get
    End Property

    Public ReadOnly Property ReferencedDocument As String
        Get
            Return _referencedDocument
        End Get
    End Property

    Public ReadOnly Property NewReference As String
        Get
            Return _newReference
        End Get
    End Property

    Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
        info.AddValue("ReferencingDocument", _referencingDocument)
        info.AddValue("ReferencedDocument", _referencedDocument)
        info.AddValue("NewReference", _newReference)
    End Sub
End Class
End Namespace

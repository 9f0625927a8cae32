' Saves a batch run to XML files under a fixed folder and loads it back. A run holds its name,
' mode and profile references, the referenced document, a tree of steps, start, completion and
' failure times, and error details. One cached XmlSerializer is built from every concrete step
' type and every BatchProcess subclass that loads from the assembly. Nullable timestamps reach the
' XML through string shadow properties in one fixed invariant format. BatchProcessExecutionContext
' is a stack of dictionary scopes: Push opens a child scope, SetObject writes to the innermost
' one, GetObject searches outward from it, and Pop clears the inner scope and returns to its
' parent.
Imports System.Activities.Statements
Imports System.ComponentModel
Imports System.Drawing.Text
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Xml
Imports System.Xml.Serialization

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Naming GenericBatchProcessStep here lets the serializer handle it where Steps is typed as
    ''' the base class; other step types are added at runtime in CreateSerializer.
    ''' </summary>
    <XmlInclude(GetType(GenericBatchProcessStep))>
    Public MustInherit Class BatchProcess

        ''' <summary>
        ''' GetNewFilename and GetLatestBatchFileName combine this root with a subfolder name.
        ''' </summary>
        Public Const BatchProcessFolder As String = "C:\ProgramData\GarneRia Software\ObveVik 6"
        Public Const BatchProcessExtension As String = ".xml"

        <XmlAttribute> Public Property Name As String
        <XmlAttribute> Public Property Description As String

        <XmlIgnore> Public ReadOnly Property FileName As String
            Get
                Return Path.GetFileName(FullPath)
            End Get
        End Property

        ''' <summary>
        ''' Not written to XML, so Deserialize leaves it empty; Save and Delete throw until a caller
        ''' assigns it, and FileName is Nothing while it is Nothing.
        ''' </summary>
        <XmlIgnore> Public Property FullPath As String

        <XmlAttribute> Public Property ObveVikProfilePath As String

        <XmlAttribute> Public Property ModeRef As String
        <XmlAttribute> Public Property ModeName As String
        <XmlAttribute> Public Property BatchProfileRef As String
        <XmlAttribute> Public Property BatchProfileName As String

        <XmlAttribute> Public Property ReferencedDocumentPath As String
        <XmlAttribute> Public Property ReferencedConfigurationName As String

        ''' <summary>
        ''' A value marks that the event happened; IsCompleted and IsFailed only test HasValue. They
        ''' are persisted through the string properties below.
        ''' </summary>
        <XmlIgnore> Public Property Started As Date?
        <XmlIgnore> Public Property Completed As Date?
        <XmlIgnore> Public Property Failed As Date?

        ''' <summary>
        ''' Without XmlAttribute these are written as child elements rather than attributes.
        ''' </summary>
        Public Property ErrorMessage As String
        Public Property StackTrace As String

        ''' <summary>
        ''' Serializer-facing shadow of Started, hidden from designers; the invariant culture keeps
        ''' the day-first text identical on any machine, and milliseconds survive a round trip.
        ''' </summary>
        <XmlAttribute("Started"), Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
        Public Property StartedString As String
            Get
                If Not Started.HasValue Then
                    Return Nothing
                Else
                    Return Started.Value.ToString("dd.MM.yyyy HH:mm:ss.fff", Globalization.CultureInfo.InvariantCulture)
                End If
            End Get
            Set(value As String)
                If String.IsNullOrEmpty(value) Then
                    Started = Nothing
                Else
                    ' ParseExact throws FormatException for any other layout, so a hand-edited
                    ' time without the exact pattern stops the whole file from loading.
                    Started = Date.ParseExact(value, "dd.MM.yyyy HH:mm:ss.fff", Globalization.CultureInfo.InvariantCulture)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same format and empty-string rule as StartedString.
        ''' </summary>
        <XmlAttribute("Completed"), Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
        Public Property CompletedString As String
            Get
                If Not Completed.HasValue Then
                    Return Nothing
                Else
                    Return Completed.Value.ToString("dd.MM.yyyy HH:mm:ss.fff", Globalization.CultureInfo.InvariantCulture)
                End If
            End Get
            Set(value As String)
                If String.IsNullOrEmpty(value) Then
                    Completed = Nothing
                Else
                    Completed = Date.ParseExact(value, "dd.MM.yyyy HH:mm:ss.fff", Globalization.CultureInfo.InvariantCulture)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same format and empty-string rule as StartedString.
        ''' </summary>
        <XmlAttribute("Failed"), Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
        Public Property FailedString As String
            Get
                If Not Failed.HasValue Then
                    Return Nothing
                Else
                    Return Failed.Value.ToString("dd.MM.yyyy HH:mm:ss.fff", Globalization.CultureInfo.InvariantCulture)
                End If
            End Get
            Set(value As String)
                If String.IsNullOrEmpty(value) Then
                    Failed = Nothing
                Else
                    Failed = Date.ParseExact(value, "dd.MM.yyyy HH:mm:ss.fff", Globalization.CultureInfo.InvariantCulture)
                End If
            End Set
        End Property

        Public ReadOnly Property IsCompleted As Boolean
            Get
                Return Completed.HasValue
            End Get
        End Property

        Public ReadOnly Property IsFailed As Boolean
            Get
                Return Failed.HasValue
            End Get
        End Property

        ''' <summary>
        ''' Elements may be any concrete step subclass known to the serializer; EnumerateSteps walks
        ''' them.
        ''' </summary>
        <XmlArray> Public Property Steps As BatchProcessStep()

        ''' <summary>
        ''' Built once by CreateSerializer and then reused by every Serialize and Deserialize.
        ''' </summary>
        Private Shared _serializer As XmlSerializer

        Public Shared Function CreateSerializer() As XmlSerializer
            If _serializer Is Nothing Then
                ' Uses only types that load, so a missing framework assembly does not stop the
                ' serializer from being built.
                Dim actualTypes As Type() = LoadableTypes(GetType(BatchProcess).Assembly)
                ' Extra types are every non-abstract step subclass plus every BatchProcess
                ' subclass, so derived objects from this assembly are recognised on read and
                ' write; types from other assemblies are not in the list.
                Dim relevantTypes As Type() = actualTypes.Where(Function(t) (Not t.IsAbstract AndAlso t.IsSubclassOf(GetType(BatchProcessStep))) Or t.IsSubclassOf(GetType(BatchProcess))).ToArray()
                Dim ns As String = "http://www.solbelia.com/Schemas/BatchProcess.1.0.0.xsd"
                ' Root element BatchProcess in this namespace; files with another root name or
                ' namespace will not deserialize.
                _serializer = New XmlSerializer(GetType(BatchProcess), Nothing, relevantTypes, New XmlRootAttribute("BatchProcess"), ns)
            End If
            Return _serializer
        End Function
        ''' <summary>
        ''' The types of the assembly that load: where a framework part is missing (WPF, WF4 under
        ''' Mono) the types that derive from it are left out.
        ''' </summary>
        Private Shared Function LoadableTypes(assembly As Assembly) As Type()
            Try
                Return assembly.GetTypes()
            Catch ex As ReflectionTypeLoadException
                ' The exception's Types array has Nothing where loading failed; those are dropped,
                ' and CanLoad removes types that load but whose base chain cannot resolve.
                Return ex.Types.Where(Function(t) t IsNot Nothing AndAlso CanLoad(t)).ToArray()
            End Try
        End Function

        Private Shared Function CanLoad(t As Type) As Boolean
            Try
                ' IsSubclassOf forces each base type to resolve; if one lives in a missing
                ' assembly the exception is caught and the type is excluded.
                Return t.IsInterface OrElse t Is GetType(Object) OrElse t.IsSubclassOf(GetType(Object))
            Catch ex As TypeLoadException
                Return False
            Catch ex As FileNotFoundException
                Return False
            End Try
        End Function

        Public Sub Serialize(ByVal fileName As String)
            Dim actualTypes As Type() = LoadableTypes(Me.GetType().Assembly)
            Dim relevantTypes As Type() = actualTypes.Where(Function(t) t.IsSubclassOf(GetType(BatchProcess)) AndAlso Not t.IsAbstract).ToArray()


            Dim serializer As XmlSerializer = CreateSerializer()
            ' StreamWriter creates the file or truncates an existing one, so the previous content
            ' is replaced.
            Using sw As New StreamWriter(fileName)
                serializer.Serialize(sw, Me)
            End Using
        End Sub
        Public Shared Function Deserialize(ByVal fileName As String) As BatchProcess
            Dim result As BatchProcess
            Dim serializer As XmlSerializer = CreateSerializer()
            Using sr As New StreamReader(fileName)
                ' The concrete class comes from the type marker on the root element; FullPath is
                ' not set here.
                result = serializer.Deserialize(sr)
            End Using
            Return result
        End Function

        ''' <summary>
        ''' Creates the folder if needed, then probes Name-1.xml, Name-2.xml and so on, returning
        ''' the first absent path: with Scan-1 and Scan-2 present it returns Scan-3. Nothing is
        ''' written, so two callers can get the same name before either saves.
        ''' </summary>
        Public Shared Function GetNewFilename(ByVal subDirectoryName As String, ByVal batchTypeName As String) As String

            Dim dirInfo As New DirectoryInfo(Path.Combine(BatchProcessFolder, subDirectoryName))
            If Not dirInfo.Exists Then
                Directory.CreateDirectory(dirInfo.FullName)
                ' Re-created so FullName reflects the folder that now exists.
                dirInfo = New DirectoryInfo(dirInfo.FullName)
            End If

            Dim i As Integer = 1
            While True
                Dim testFilename = Path.Combine(dirInfo.FullName, String.Format("{0}-{1}{2}", batchTypeName, i, BatchProcessExtension))
                If Not File.Exists(testFilename) Then
                    Return testFilename
                End If
                i += 1
            End While
        End Function
        Public Shared Function GetLatestBatchFileName(ByVal subDirectoryName As String, ByVal batchTypeName As String) As String
            Dim dirInfo As New DirectoryInfo(Path.Combine(BatchProcessFolder, subDirectoryName))
            If Not dirInfo.Exists Then
                Return Nothing
            Else
                ' The wildcard also matches names like Scan-old-3.xml for batchTypeName Scan.
                Dim matchingFiles As FileInfo() = dirInfo.GetFiles(String.Format("{0}-*{1}", batchTypeName, BatchProcessExtension))
                If matchingFiles.Length = 0 Then
                    Return Nothing
                Else
                    ' Chosen by last write time, not by number: if Scan-2 was rewritten after
                    ' Scan-5 was saved, Scan-2 is returned.
                    Return (From f As FileInfo In matchingFiles Order By f.LastWriteTime Descending).First.FullName
                End If
            End If
        End Function
        Public Sub Save()
            If String.IsNullOrEmpty(FullPath) Then
                Throw New InvalidOperationException("Unable to save batch process without a filename.")
            End If
            Serialize(FullPath)
        End Sub
        ''' <summary>
        ''' A missing file is not an error; only an empty FullPath throws.
        ''' </summary>
        Public Sub Delete()
            If String.IsNullOrEmpty(FullPath) Then
                Throw New InvalidOperationException("Unable to save batch process without a filename.")
            End If
            Dim fileInfo As New FileInfo(FullPath)
            If fileInfo.Exists Then
                fileInfo.Delete()
            End If
        End Sub

        ''' <summary>
        ''' Empty hooks; subclasses override them to set up and tear down run state in the context.
        ''' </summary>
        Public Overridable Sub Initialize(ByVal context As BatchProcessExecutionContext)
        End Sub

        Public Overridable Sub Terminate(ByVal context As BatchProcessExecutionContext)
        End Sub

        ''' <summary>
        ''' Yields what each top-level step's EnumerateSteps yields, in Steps order; a null Steps
        ''' array yields nothing.
        ''' </summary>
        Public Iterator Function EnumerateSteps() As IEnumerable(Of BatchProcessStep)
            If Steps Is Nothing Then Return
            For Each item In Steps
                For Each substep In item.EnumerateSteps
                    Yield substep
                Next
            Next
        End Function

    End Class

    Public Class TaskSkippedException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

    End Class

    Public Class DuplicateTaskException
        Inherits Exception

        Public Sub New()
        End Sub
    End Class

    Public Class TaskAlreadyFailedException
        Inherits Exception

        Public Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' Each Push adds a scope whose entries shadow same-named entries in outer scopes until the
    ''' matching Pop.
    ''' </summary>
    Public Class BatchProcessExecutionContext
        Implements IDisposable

        ''' <summary>
        ''' Set only by Push on child contexts; the root context's Parent is Nothing.
        ''' </summary>
        Public ReadOnly Property Parent As BatchProcessExecutionContext
        ''' <summary>
        ''' Counts scopes from the current one up to the root: a fresh context reports 1, and after
        ''' one Push it reports 2.
        ''' </summary>
        Public ReadOnly Property Depth As Integer
            Get
                Dim d = 0
                Dim c = _currentContext
                While c IsNot Nothing
                    d += 1
                    c = c.Parent
                End While
                Return d
            End Get
        End Property

        ''' <summary>
        ''' On the root object this follows Push and Pop; each child created by Push points to
        ''' itself.
        ''' </summary>
        Private _currentContext As BatchProcessExecutionContext
        Private _objects As New Dictionary(Of String, Object)

        Public Sub New()
            _currentContext = Me
        End Sub

        Public Function GetObject(Of T)() As T
            ' Keyed by the simple type name, so two types with the same Name in different
            ' namespaces share one entry.
            Return GetObject(Of T)(GetType(T).Name)
        End Function
        Public Function GetObject(Of T)(ByVal name As String) As T
            Dim c = _currentContext
            Do
                ' Searches from the innermost scope outward, so the nearest entry wins.
                If c._objects.ContainsKey(name) Then
                    ' Throws InvalidCastException if the stored object is not a T.
                    Return DirectCast(c._objects(name), T)
                End If
                c = c.Parent
            Loop While c IsNot Nothing
            ' Not found yields the default of T, such as 0 for Integer.
            Return Nothing
        End Function
        Public Sub SetObject(Of T)(ByVal value As T)
            ' Writes only the innermost scope; an outer value with the same key becomes visible
            ' again after Pop.
            _currentContext._objects(GetType(T).Name) = value
        End Sub
        Public Sub SetObject(Of T)(ByVal name As String, ByVal value As T)
            _currentContext._objects(name) = value
        End Sub
        Public Sub Push()
            Dim newContext As New BatchProcessExecutionContext With {
                ._Parent = _currentContext
            }
            _currentContext = newContext
        End Sub
        Public Sub Pop()
            ' The root scope is never removed, so extra Pop calls do nothing.
            If _currentContext.Parent Is Nothing Then
                Return
            End If
            Dim currentContext = _currentContext
            _currentContext = currentContext.Parent
            ' Disposing clears the child's dictionary, so objects set since the matching Push are
            ' dropped.
            currentContext.Dispose()
        End Sub

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' A second Dispose does nothing.
            If Not Me.disposedValue Then
                If disposing Then
                    If Me._objects IsNot Nothing Then Me._objects.Clear()
                End If
                Me.disposedValue = True
            End If
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region


        Public Overrides Function ToString() As String
            Return String.Format("Context (depth={0})", Depth)
        End Function
    End Class

End Namespace

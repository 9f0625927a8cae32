Imports System.IO
Imports System.Reflection
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.swdocumentmgr
Imports FileSystem = SolbeLia.SolidWorks.FileSystem

''' <summary>
''' Plays the host's part for the Document Manager context: COM activation of
''' "SwDocumentMgr.SwDMClassFactory" is not there under Mono (Type.GetTypeFromProgID throws
''' "Unmanaged activation is not supported"), so the stand-in's class factory is handed the
''' context's licence key and its application is put where DocumentContext.Manager keeps it.
''' Documents are files in a temporary folder, in the stand-in's XML form.
''' </summary>
Friend NotInheritable Class FileSystemHost
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "swfs-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Folder)
    End Sub

    Public Function CreateContext() As FileSystem.DocumentContext
        Dim context As New FileSystem.DocumentContext(Nothing, "placeholder-licence-key")
        Dim fields = GetType(FileSystem.DocumentContext)
        Dim key = CStr(fields.GetField("_licenseKey", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(context))
        Dim application = New SwDMClassFactoryClass().GetApplication(key)
        fields.GetField("_manager", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(context, application)
        Return context
    End Function

    Public Function Write(name As String, xml As XElement) As String
        Dim file = Path.Combine(Folder, name)
        xml.Save(file)
        Return file
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub
End Class

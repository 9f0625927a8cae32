Imports System.IO
Imports SolbeLia.Interfaces.Cad
Imports FileSystem = SolbeLia.SolidWorks.FileSystem

''' <summary>
''' The program's Document Manager context (019), which makes the Document Manager through its ProgId
''' "SwDocumentMgr.SwDMClassFactory" (the stand-in's class factory under Mono). Documents are files in a
''' temporary folder, in the stand-in's XML form.
''' </summary>
Friend NotInheritable Class FileSystemHost
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "swfs-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Folder)
    End Sub

    Public Function CreateContext() As FileSystem.DocumentContext
        Return New FileSystem.DocumentContext(Nothing, "placeholder-licence-key")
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

Imports System.IO
Imports System.Windows.Threading
Imports Microsoft.Practices.ServiceLocation
Imports Microsoft.Practices.Unity
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports FileSystem = SolbeLia.SolidWorks.FileSystem

''' <summary>
''' A model tree as files in a temporary folder, in the Document Manager stand-in's XML form, read
''' through the program's file system context (019) in its document context service (096). It plays
''' the host's part: the service locator, which the modes reach through
''' EnterpriseLibraryContainer.Current, hands out the context service and the program's string
''' resource as translator, as the program's container configuration does. The modes' dispatcher
''' runs on Mono through DispatcherContext.
''' </summary>
Friend NotInheritable Class ModelFiles
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "obvevik-modes-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Service As New SolbeLia.Cad.DocumentContextService()

    Public Sub New()
        DispatcherContext.Patch()
        Directory.CreateDirectory(Folder)
        Service.AddContext(New FileSystem.DocumentContext(Service, "placeholder-licence-key"))
        Dim container As New UnityContainer()
        container.RegisterInstance(Of IDocumentContextService)(Service)
        Dim strings As New SolbeLia.Library.Resources.StringResource()
        strings.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Strings.xml"))
        DirectCast(strings, ITranslationProvider).CurrentLanguage = New Globalization.CultureInfo("en-US")
        container.RegisterInstance(Of ITranslationProvider)(strings)
        Dim locator As New UnityServiceLocator(container)
        ServiceLocator.SetLocatorProvider(Function() locator)
    End Sub

    Public Function Write(name As String, xml As XElement) As String
        Dim file = Path.Combine(Folder, name)
        xml.Save(file)
        Return file
    End Function

    ''' <summary>An assembly holding a part and a suppressed cover, all in the folder.</summary>
    Public Function WriteAssembly() As String
        Dim part = <SwDMDocument activeConfiguration="Default"><Configuration name="Default"/></SwDMDocument>
        Dim frame = Write("frame.sldprt", part)
        Dim cover = Write("cover.sldprt", part)
        Return Write("main.sldasm", <SwDMDocument activeConfiguration="Default">
                                        <Configuration name="Default">
                                            <Component name="frame-1" path=<%= frame %> configuration="Default"/>
                                            <Component name="cover-1" path=<%= cover %> configuration="Default" suppressed="true"/>
                                        </Configuration>
                                    </SwDMDocument>)
    End Function

    ''' <summary>
    ''' Runs a mode's work on this thread's dispatcher, where the mode hands its feeds, until the
    ''' mode completes or fails; the failure, if any, is returned, the feeds are kept in feeds.
    ''' </summary>
    Public Shared Function RunToEnd(mode As IObservable(Of IFeed), start As Action, Optional feeds As List(Of IFeed) = Nothing) As Exception
        Dim frame As New DispatcherFrame()
        Dim failure As Exception = Nothing
        Using mode.Subscribe(Sub(f) feeds?.Add(f),
                             Sub(e)
                                 failure = e
                                 frame.Continue = False
                             End Sub,
                             Sub() frame.Continue = False)
            start()
            Dispatcher.PushFrame(frame)
        End Using
        Return failure
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Service.Dispose()
        Directory.Delete(Folder, True)
    End Sub
End Class

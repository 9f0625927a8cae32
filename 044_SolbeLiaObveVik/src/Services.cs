/*
 * Builds and owns the service objects that a host application uses to work with CAD documents. It
 * keeps a file-system document context registered and adds or drops a live SolidWorks session
 * context as an instance appears or goes away. The constructor runs InitializeServices, which
 * picks a path by host type and options. After that, the watchdog's SolidWorksChanged event, wired
 * through the _watchDog property setter, adopts or releases the SldWorks instance. The document
 * context service calls back into RequestCreateContext and RequestDestroyContext to start or quit
 * SolidWorks on demand, while callers fetch services by type through GetService and release them
 * through Dispose.
 */
using System;
using System.Diagnostics;
using System.Reflection;
using System.Runtime.CompilerServices;

using SolbeLia.Cad;
using SolbeLia.Interfaces.Application;
using SolbeLia.Interfaces.Cad;
using SolbeLia.Library.Application;
using SolbeLia.SolidWorks.PdmEnterprise;
using SolbeLia.SolidWorks.CadSession;
using SolbeLia.SolidWorks.FileSystem;

using SolidWorks.Interop.sldworks;

namespace SolbeLia.ObveVik
{
    /// <summary>
    /// Read by the second Services constructor. Both flags start false, so passing a new instance
    /// turns the CAD session off on a native client, whereas the first constructor leaves _options
    /// null and the session on.
    /// </summary>
    public class ServiceOptions
    {
        public ServiceOptions()
        {
            UseCadSession = false;
            UseFileSystem = false;
        }
        bool _UseCadSession;
        public bool UseCadSession { get => _UseCadSession; set => _UseCadSession = value; }
        bool _UseFileSystem;
        public bool UseFileSystem { get => _UseFileSystem; set => _UseFileSystem = value; }
    }

    [CLSCompliant(false)]
    public class Services : IDisposable
    {
        /// <summary>
        /// When solidWorks is not null, InitializeServices skips connecting and goes straight to
        /// building the CAD session context; _options stays null, which keeps useCadSession true.
        /// </summary>
        public Services(SldWorks solidWorks, Application application)
        {
            _solidWorks = solidWorks;
            _application = application;
            InitializeServices();
        }
        /// <summary>
        /// Starts with no SldWorks, so InitializeServices has to find or start one according to the
        /// host type and options.
        /// </summary>
        public Services(Application application, ServiceOptions options)
        {
            _application = application;
            _options = options;
            InitializeServices();
        }

        public const string MaterialDatabasesPathKey = "Material Databases";
        const string PathsResourceKey = "Paths";

        ServiceOptions _options;
        SldWorks _solidWorks;
        DocumentContextService _documentContextService;
        SolidWorks.Common.SolidWorksRevisionResolver _revisionResolver;
        SolidWorksMaterialDatabaseService _materialDatabaseService;
        SolidWorksMaterialDatabasePathService _materialDatabasePathProvider;
        SolidWorks.CadSession.DocumentContext _cadSessionContext;
        SolidWorks.FileSystem.DocumentContext _fileSystemContext;
        VaultService _vaultService;

        /// <summary>
        /// Setting this property moves the SolidWorksChanged subscription from the old watchdog to
        /// the new one. The freshly created delegate still unsubscribes the old one because
        /// delegates compare by target and method. Synchronized makes concurrent sets lock on this
        /// Services instance.
        /// </summary>
        private SolidWorksWatchDog _watchDog 
        { 
            get => __watchDog;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler handler = new EventHandler(_watchDog_SolidWorksChanged);
                if (__watchDog != null)
                {
                    __watchDog.SolidWorksChanged -= handler;
                }
                __watchDog = value;
                if (__watchDog != null)
                {
                    __watchDog.SolidWorksChanged += handler;
                }
            }
        }
        private Application _application
        {
            get => __application;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => __application = value;
        }
        /// <summary>
        /// Steps run in a fixed order: the document context service must exist before the
        /// file-system context registers with it, and the revision resolver must exist before the
        /// watchdog that takes its default revision.
        /// </summary>
        private void InitializeServices()
        {
            _documentContextService = new DocumentContextService(RequestCreateContext, RequestDestroyContext);
            _materialDatabaseService = new SolidWorksMaterialDatabaseService(_materialDatabasePathProvider);
            _vaultService = new VaultService();

            string license = GetDocMgrLicenseKey();
            _fileSystemContext = new SolidWorks.FileSystem.DocumentContext(_documentContextService, license);
            _documentContextService.AddContext(_fileSystemContext);
           
            // The resolver is built with a range from ByYear(2004) to ByYear(2100), and only its
            // DefaultRevision is used here.
            _revisionResolver = new SolidWorks.Common.SolidWorksRevisionResolver(SolidWorks.Common.SolidWorksRevision.ByYear(2004),
                                                                                 SolidWorks.Common.SolidWorksRevision.ByYear(2100));
            _watchDog = new SolidWorksWatchDog(6000, _revisionResolver.DefaultRevision);

            // Only an add-in host with no instance passed in tries to attach to a running
            // SolidWorks at this point.
            if (_application.Host.HostType == ApplicationHostType.AddIn && _solidWorks == null && _watchDog.TryConnectToSolidWorks())
            {
                _solidWorks = _watchDog.SolidWorks;
            }

            // With the first constructor _options is null, so a native client tries to connect
            // unless options explicitly say otherwise.
            bool useCadSession = true;
            if (_options != null)
            {
                useCadSession = _options.UseCadSession;
            }

            if (_solidWorks == null)
            {
                // Non-native hosts don't block here: the watchdog runs in the background and its
                // SolidWorksChanged handler builds the CAD context later, leaving only the
                // file-system context for now.
                if (_application.Host.HostType != ApplicationHostType.NativeClient)
                {
                    _watchDog.Start();
                    return;
                }
                else if (!useCadSession)
                {
                    _application.SubmitVerbose(this, "Omit cad session and use only file system context.");
                    return;
                }
                _application.SubmitVerbose(this, "Connecting to SolidWorks...");

                // On the native client path a successful connection raises SolidWorksChanged, whose
                // handler adds the CAD session context and the material path provider.
                if (_watchDog.TryConnectToSolidWorks())
                {
                    _application.SubmitVerbose(this, "Successfully connected to SolidWorks.");
                    _solidWorks = _watchDog.SolidWorks;
                    return;
                }
                else
                {
                    _application.SubmitVerbose(this, "Failed to connect to SolidWorks.");
                    return;
                }
            }

            // Reached only when an SldWorks is already known, from the constructor or the add-in
            // connection. The material service created at the start is replaced by one bound to
            // this instance's path provider.
            _materialDatabasePathProvider = new SolidWorksMaterialDatabasePathService(_solidWorks);
            _materialDatabaseService = new SolidWorksMaterialDatabaseService(_materialDatabasePathProvider);
            _cadSessionContext = new SolidWorks.CadSession.DocumentContext(_solidWorks, _documentContextService);
            _documentContextService.AddContext(_cadSessionContext);

        }

        /// <summary>
        /// Returns a fixed string that InitializeServices hands to the file-system document
        /// context.
        /// </summary>
        private string GetDocMgrLicenseKey()
        {
            string license = "YOUR_DOCUMENT_MANAGER_LICENSE_KEY";
            return license;
        }

        /// <summary>
        /// Any exception is traced and swallowed, so it does not propagate out of Dispose; the
        /// Unindent in finally keeps the trace indentation balanced even then.
        /// </summary>
        private void DisposeResources()
        { 
            Trace.TraceInformation("Disposing resources...", nameof(Services));
            Trace.Indent();
            try
            {
                _documentContextService.Dispose();
                _documentContextService = null;
                _materialDatabaseService = null;
                _vaultService = null;               

                if (_watchDog != null)
                {
                    // Assigning null goes through the property setter, which also detaches the
                    // SolidWorksChanged handler.
                    _watchDog.Dispose();
                    _watchDog = null;
                }

                // Must dispose this object last.
                _solidWorks = null;

            }
            catch (Exception ex)
            {
                Trace.TraceError("Error occured while disposing user interface resources.", GetType().Name);
                Trace.TraceError(ex.ToString(), GetType().Name);
            }
            finally
            {
                Trace.Unindent();
            }
            
            Trace.TraceInformation("Resources disposed successfully", GetType().Name);

        }
        /// <summary>
        /// Called back by the document context service. Returns true only for the Cad type, after
        /// removing and disposing the CAD context and quitting SolidWorks; any other type is left
        /// alone.
        /// </summary>
        private bool RequestDestroyContext(DocumentContextType contextType)
        {
            // Only the cad session can be destroyed.
            if (contextType == DocumentContextType.Cad)
            {
                _documentContextService.RemoveContext(_cadSessionContext);
                _cadSessionContext.Dispose();

                _solidWorks.ExitApp();
                // Clearing the reference before restarting the watchdog means that a later
                // SolidWorksChanged with no instance finds _solidWorks null and does not try to
                // remove the context again.
                _solidWorks = null;

                // Immediately start the SolidWorks app.
                if (_watchDog != null)
                {
                    _watchDog.Start();
                }
                return true;
            }
            return false;
        }
        /// <summary>
        /// Returns true only when the type is Cad, the watchdog holds no instance and
        /// TryStartSolidWorks succeeds. An already running instance gives false.
        /// </summary>
        private bool RequestCreateContext(DocumentContextType contextType)
        {
            bool result = false;
            if (contextType == DocumentContextType.Cad)
            {
                if (_watchDog == null)
                {
                    // Recreated through the property so that the new watchdog gets the
                    // SolidWorksChanged handler attached.
                    _watchDog = new SolidWorksWatchDog(6000, _revisionResolver.DefaultRevision);
                }
                if (_watchDog.SolidWorks == null)
                {
                    if (_watchDog.TryStartSolidWorks())
                    {
                        result = true;
                    }
                }
            }

            return result;
        }
        /// <summary>
        /// When the watchdog reports no instance, the CAD context is torn down only if this object
        /// still holds one. When it reports an instance and none is held, that instance is adopted
        /// together with new material services and a CAD context. An instance reported while one is
        /// already held changes nothing.
        /// </summary>
        private void _watchDog_SolidWorksChanged(object sender, EventArgs e)
        {
            // Code to respond to the 'SolidWorksChanged' event.

            if (_watchDog.SolidWorks == null)
            {
                // The SolidWorks instance has been closed unexpectedly (not through a request to destroy the context).
                // So dispose of the CAD session instance and null out the SldWorks refeference.
                if (_solidWorks != null)
                {
                    _documentContextService.RemoveContext(_cadSessionContext);
                    _cadSessionContext.Dispose();
                    _cadSessionContext = null;
                    _solidWorks = null;
                }
                return;
            }

            if (_solidWorks == null)
            {
                _solidWorks = _watchDog.SolidWorks;
                _materialDatabasePathProvider = new SolidWorksMaterialDatabasePathService(_solidWorks);
                _materialDatabaseService = new SolidWorksMaterialDatabaseService(_materialDatabasePathProvider);
                _cadSessionContext = new SolidWorks.CadSession.DocumentContext(_solidWorks, _documentContextService);
                _documentContextService.AddContext(_cadSessionContext);
            }
        }
        /// <summary>
        /// Scans four fields in a fixed order and returns the first non-null one whose runtime type
        /// can be assigned to T, or null if none matches. For example, GetService&lt;object&gt;()
        /// returns the watchdog whenever it exists, and returns the document context service only
        /// after the watchdog has been disposed.
        /// </summary>
        public T GetService<T>() where T : class
        {
            foreach (object item in new object[] { _watchDog, _documentContextService, _materialDatabaseService, _vaultService })
            {
                if (item != null && typeof(T).IsAssignableFrom(item.GetType()))
                {
                    return (T)item;
                }
            }
            return null;
        }

        bool disposedValue;

		SolidWorksWatchDog __watchDog;

		Application __application;

		/// <summary>
		/// disposedValue makes a second call do nothing; with disposing false, only the flag is
		/// set.
		/// </summary>
		protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                if (disposing)
                {
                    DisposeResources();
                    _solidWorks = null;
                    _application = null;
                }                
            }
            disposedValue = true;
        }

        /// <summary>
        /// Runs the managed cleanup once and tells the garbage collector no finalization is needed.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}

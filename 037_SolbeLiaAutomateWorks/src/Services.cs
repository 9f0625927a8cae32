/*
 * Connects a host application to SolidWorks document services and keeps them in step with whether
 * a SolidWorks process is running. Construction builds a document context service whose create and
 * destroy callbacks point back into this class, and registers file-system and PDM contexts. It
 * then either adds a CAD session context for a supplied SolidWorks instance or leaves a watchdog
 * to find one. The watchdog's change event adds or removes that context and rebuilds the material
 * database services as the process appears or goes away. Settings changes re-pick the SolidWorks
 * revision the watchdog targets, and Dispose unhooks the settings event and tears down the context
 * service and watchdog.
 */
#pragma warning disable IDE1006 // Naming Styles

using System;
using System.Linq;
using System.Runtime.CompilerServices;

using WCad = SolbeLia.Interfaces.Cad;
using WIap = SolbeLia.Interfaces.Application;
using WDoc = SolbeLia.Cad.DocumentContextService;
using WFls = SolbeLia.SolidWorks.FileSystem;
using WSld = SolbeLia.SolidWorks.Common;
using WSwf = SolbeLia.SolidWorks.FileSystem;
using WSwp = SolbeLia.SolidWorks.PdmEnterprise;
using WSws = SolbeLia.SolidWorks.CadSession;

#region Partial code block(s)
namespace SolbeLia.AutomateWorks
{
    [CLSCompliant(false)]
    public partial class Services : IDisposable
    {
        public const string MaterialDatabasesPathKey = "Material Databases";
        private const string PathsResourceKey = "Paths";
        private WSws.SolidWorksWatchDog __watchDog;
        /// <summary>
        /// Moving the SolidWorksChanged subscription inside the setter means assigning null or a
        /// replacement never leaves a handler attached to a discarded watchdog. A fresh
        /// EventHandler still unsubscribes the earlier one because delegates compare equal by
        /// target and method.
        /// </summary>
        private WSws.SolidWorksWatchDog _watchDog
        {
            get => __watchDog;

            // Synchronized locks on this instance, so concurrent assignments cannot interleave the
            // unsubscribe, store and subscribe steps.
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                var watchDogChanged = new EventHandler(_watchDog_SolidWorksChanged);
                if (__watchDog is WSws.SolidWorksWatchDog w)
                    w.SolidWorksChanged -= watchDogChanged;
                __watchDog = value;
                if (__watchDog is WSws.SolidWorksWatchDog x)
                    x.SolidWorksChanged += watchDogChanged;
            }
        }
        private Application __application;
        private Application _application
        {
            get => __application;

            [MethodImpl(MethodImplOptions.Synchronized)]
            set => __application = value;
        }

        public Services(global::SolidWorks.Interop.sldworks.SldWorks solidWorks, Application application)
        {
            // _solidWorks is assigned before InitializeServices, so the CAD session context is
            // created directly and no watchdog connection attempt is made.
            disposedValue = false;
            _solidWorks = solidWorks;
            _application = application;
            InitializeServices();
        }

        public Services(Application application)
        {
            disposedValue = false;
            _application = application;
            InitializeServices();
        }

        private void SettingsChangedHandler(Object sender, EventArgs e) => UpdateWatchdogRevision();

        WSld.SolidWorksRevisionResolver _revisionResolver;
        private global::SolidWorks.Interop.sldworks.SldWorks _solidWorks;

        private void UpdateWatchdogRevision()
        {
            // The fallback applies when the application's Settings is null or not an
            // AutomateWorksSettings; the registry is then read for the ProgId.
            var settings = _application.Settings as AutomateWorksSettings;
            if (settings is null)
            {
                settings = new AutomateWorksSettings();
                settings.RegistryKeyName = @"Software\GarneRia Software\AutomateWorks 6";
                settings.ReadFromRegistry();
            }

            // Picks the first available revision whose ProgId matches the configured one, compared
            // case-sensitively. If nothing matches, rev is null and the watchdog keeps its current
            // revision, which is DefaultRevision right after initialization.
            var rev = _revisionResolver.AvailableRevisions
                .Where(r => string.Compare(System.Convert.ToString(r.ProgId), System.Convert.ToString(settings!.SolidWorksProgIdToUse), false) == 0)
                .Select(r => r)
                .FirstOrDefault();

            if (rev is object)
                _watchDog.SolidWorksRevisionToUse = rev;
        }

        private WDoc _documentContextService;
        private WSws.SolidWorksMaterialDatabaseService _materialDatabaseService;
        private WSws.SolidWorksMaterialDatabasePathService _materialDatabasePathProvider;
        private WSws.DocumentContext _cadSessionContext;
        private WFls.DocumentContext _fileSystemContext;
        private WSwp.DocumentContext _pdmContext;

        private void InitializeServices()
        {
            // The two callbacks let the context service ask this class to open or close a CAD
            // session on demand.
            _documentContextService = new WDoc(RequestCreateContext, RequestDestroyContext);

            // _materialDatabasePathProvider is assigned here when a SolidWorks instance was passed
            // in; otherwise it is still null at this point.
            if (_solidWorks is not null)
                _materialDatabasePathProvider = new WSws.SolidWorksMaterialDatabasePathService(_solidWorks);
            // The path provider must exist before the material database service that is given it.
            _materialDatabaseService = new WSws.SolidWorksMaterialDatabaseService(_materialDatabasePathProvider);

            var licenseStr = GetDocMgrLicenseKey();
            _fileSystemContext = new WSwf.DocumentContext(_documentContextService, licenseStr);
            _documentContextService.AddContext(_fileSystemContext);

            _pdmContext = new WSwp.DocumentContext(_documentContextService);
            _documentContextService.AddContext(_pdmContext);

            // The resolver has to exist before the watchdog, which takes its DefaultRevision, and
            // before UpdateWatchdogRevision, which reads AvailableRevisions.
            _revisionResolver = new WSld.SolidWorksRevisionResolver(WSld.SolidWorksRevision.ByYear(2004), 0);

            _application.SettingsChanged += SettingsChangedHandler;

            // UpdateWatchdogRevision dereferences _watchDog, so the watchdog must be created
            // before that call.
            _watchDog = new WSws.SolidWorksWatchDog(6000d, _revisionResolver.DefaultRevision);
            UpdateWatchdogRevision();

            if (_solidWorks is null)
            {
                // When the connection fails, polling is started only for non-standalone hosts. A
                // standalone host is left without a running watchdog until RequestDestroyContext
                // starts it.
                if (!_watchDog.TryConnectToSolidWorks(false) && _application.Host.HostType != WIap.ApplicationHostType.Standalone)
                {
                    _watchDog.Start();
                }
            }
            else
            {
                _cadSessionContext = new WSws.DocumentContext(_solidWorks, _documentContextService);
                _documentContextService.AddContext(_cadSessionContext);
            }
        }

        private string GetDocMgrLicenseKey() => "<SOLIDWORKS_DOCUMENT_MANAGER_LICENSE_KEY>";

        private void DisposeResources()
        {
            System.Diagnostics.Trace.WriteLine("Disposing resources...", GetType().Name);
            System.Diagnostics.Trace.Indent();

            // Unsubscribing first stops a settings change during teardown from reaching a watchdog
            // that is being disposed.
            _application.SettingsChanged -= SettingsChangedHandler;

            // Dispose Interoperability Services
            try
            {
                _documentContextService.Dispose();
                _documentContextService = null;

                _materialDatabaseService = null;

                if (_watchDog is not null)
                {
                    _watchDog.Dispose();
                    // Assigning null through the property also detaches the SolidWorksChanged
                    // handler.
                    _watchDog = null;
                }

                _solidWorks = null;
            }
            catch (Exception ex)
            {
                // Any exception is traced and swallowed, the steps after the failing one are
                // skipped, and the final success message is still written.
                System.Diagnostics.Trace.TraceError("Error occured while disposing user interface resources.", GetType().Name);
                System.Diagnostics.Trace.TraceError(ex.ToString(), GetType().Name);
            }
            finally
            {
                System.Diagnostics.Trace.Unindent();
            }
            System.Diagnostics.Trace.WriteLine("Resources disposed successfully", GetType().Name);
        }

        /// <summary>
        /// Handles only the CADSession type. It removes and disposes the session context, exits
        /// SolidWorks and restarts the watchdog so a later process can be detected. Every other
        /// type returns false.
        /// </summary>
        private Boolean RequestDestroyContext(WCad.DocumentContextType contextType)
        {
            bool result = default;

            switch (contextType)
            {
                case WCad.DocumentContextType.CADSession:
                    {
                        _documentContextService.RemoveContext(_cadSessionContext);
                        _cadSessionContext.Dispose();
                        _solidWorks.ExitApp();
                        _solidWorks = null;
                        if (_watchDog is not null)
                            _watchDog.Start();
                        result = true;
                        break;
                    }

                default:
                    {
                        result = false;
                        break;
                    }
            }

            return result;
        }

        /// <summary>
        /// For CADSession, the watchdog is recreated if it was cleared. Start-up is attempted only
        /// when SolidWorks is not already alive, so result is true only when a start succeeded and
        /// stays false when a process was already running.
        /// </summary>
        private Boolean RequestCreateContext(WCad.DocumentContextType contextType)
        {
            var result = default(bool);

            switch (contextType)
            {
                case WCad.DocumentContextType.CADSession:
                    {
                        if (_watchDog is null)
                            _watchDog = new WSws.SolidWorksWatchDog(6000, _revisionResolver.DefaultRevision);

                        if (!_watchDog.IsSolidWorksAlive)
                        {
                            if (_watchDog.TryStartSolidWorks(false))
                                result = true;
                            else
                                result = false;
                        }
                        break;
                    }

                default:
                    {
                        result = false;
                        break;
                    }
            }

            return result;
        }

        /// <summary>
        /// Reacts to two transitions: the watched process disappearing while this class still holds
        /// a reference, and a process appearing while it holds none. When both references are set,
        /// nothing happens.
        /// </summary>
        private void _watchDog_SolidWorksChanged(Object sender, EventArgs e)
        {
            // The SLDWORKS process was destroyed
            if (_watchDog.SolidWorks is null)
            {
                // Cleanup runs only when a session was known here, so repeated notifications of
                // the same loss do nothing.
                if (_solidWorks is object)
                {
                    System.Diagnostics.Trace.WriteLine("Removing Cad Session Context from DocumentContextService", GetType().Name);
                    if (_cadSessionContext is not null)
                    {
                        _documentContextService.RemoveContext(_cadSessionContext);
                        _cadSessionContext.Dispose();
                        _cadSessionContext = null;
                    }

                    _solidWorks = null;
                }
            }
            // The SLDWORKS process was created
            else if (_solidWorks is null)
            {
                System.Diagnostics.Trace.WriteLine("Creating new Cad Session Context into DocumentContextService", GetType().Name);

                // Both material services are rebuilt against the new instance, replacing any built
                // with a null path provider at start-up.
                _solidWorks = _watchDog.SolidWorks;
                _materialDatabasePathProvider = new WSws.SolidWorksMaterialDatabasePathService(_solidWorks);
                _materialDatabaseService = new WSws.SolidWorksMaterialDatabaseService(_materialDatabasePathProvider);
                _cadSessionContext = new WSws.DocumentContext(_solidWorks, _documentContextService);
                _documentContextService.AddContext(_cadSessionContext);
            }
        }
        /// <summary>
        /// Gets the first initialized service that can be assigned to the given service type.
        /// </summary>
        /// <typeparam name="T">The service type to obtain</typeparam>
        /// <returns>The matching service, or <c>null</c> when none is found.</returns>
        /// <remarks>
        /// Only the services that are already initialized are taken into consideration in this search.
        /// </remarks>
        public T GetService<T>() where T : class
        {
            // Candidates are checked in the order watchdog, context service, material database
            // service, revision resolver, and the first assignable one wins. For example,
            // GetService<object>() returns the watchdog whenever it is non-null. The path provider
            // and the individual contexts are never returned.
            foreach (object svc in new object[] { _watchDog, _documentContextService, _materialDatabaseService, _revisionResolver })
            {
                if (svc is not null && typeof(T).IsAssignableFrom(svc.GetType()))
                    return (T)svc;
            }

            return null;
        }
    }
}
#endregion
#region Disposing region
namespace SolbeLia.AutomateWorks
{
    public partial class Services
    {
        bool disposedValue;

        /// <summary>
        /// disposedValue is set even when disposing is false, so a later Dispose(true) call
        /// releases nothing.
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

        public void Dispose()
        {
            Dispose(disposing: true);
            // No finalizer is declared in this class, but suppressing finalization keeps derived
            // types with one from running it after an explicit Dispose.
            GC.SuppressFinalize(this);
        }
    }
}
#endregion

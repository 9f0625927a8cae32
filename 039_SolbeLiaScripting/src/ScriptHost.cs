namespace SolbeLia.Scripting
{
    using SolbeLia.Interfaces.Scripting;
    using SolbeLia.Library.Diagnostics;
    using System;
    using System.Windows;

    /// <summary>
    /// ScriptHost component.
    /// </summary>
    public class ScriptHost : DependencyObject, IScriptHost
    {
        // Used declared properties (DP = Dependency Property)
        #region DP

        /// <summary>
        /// Exposes script to be executed as Dependency Property.
        /// </summary>
        public static readonly DependencyProperty ScriptProperty = DependencyProperty.Register("Script", typeof(string), typeof(ScriptHost));

        /// <summary>
        /// Exposes the compile errors of the script as Dependency Property.
        /// </summary>
        public static readonly DependencyProperty CompileErrorsProperty =
                        DependencyProperty.Register("CompileErrors", typeof(CompileErrorCollection), typeof(ScriptHost), new PropertyMetadata(null));

        /// <summary>
        /// Exposes enumerator of methods defined in the script as Dependency Property.
        /// </summary>
        public static readonly DependencyProperty MethodsProperty =
                        DependencyProperty.Register("Methods", typeof(MethodCollection), typeof(ScriptHost), new PropertyMetadata(null));

        /// <summary>
        /// Language or extension of script.
        /// Currently supported script types are VB, C#, J#, VBScript and JScript.
        /// </summary>
        public static readonly DependencyProperty LanguageProperty = DependencyProperty.Register("Language", typeof(string), typeof(ScriptHost));
        
        /// <summary>
        /// EnableDebugBinding Dependency Property.
        /// </summary>
        public static readonly DependencyProperty EnableDebugProperty =
                        DependencyProperty.Register("EnableDebug", typeof(bool), typeof(ScriptHost), new PropertyMetadata(false));

        /// <summary>
        /// ImplementationBinding Dependency Property.
        /// </summary>
        public static readonly DependencyProperty ImplementationProperty = DependencyProperty.Register("Implementation", typeof(IScriptHostImplementation), typeof(ScriptHost));

        #endregion

        /// <summary>
        /// AssemblyReference Collection.
        /// It is used to refer to other assemblies from the script.
        /// </summary>
        private AssemblyReferenceCollection _assemblyReferences = new AssemblyReferenceCollection();

        /// <summary>
        /// ObjectReference Collection.
        /// </summary>
        private ObjectReferenceCollection _objectReferences = new ObjectReferenceCollection();

        /// <summary>
        /// Script class name.
        /// This should be a subclass of <see cref="ScriptBase"/>.
        /// </summary>
        private Type _scriptBaseClass = typeof(ActualScriptBase);

        /// <summary>
        /// Initializes a new instance of the <see cref="ScriptHost"/> class. 
        /// Add compile error collection and method collection to the instance.
        /// </summary>
        public ScriptHost()
        {
            // Each instance gets its own collections, so hosts never share error or method lists
            // through a metadata default. These start empty and are replaced by the
            // implementation's collections when one is created or compiled.
            this.SetValue(CompileErrorsProperty, new CompileErrorCollection());
            this.SetValue(MethodsProperty, new MethodCollection());
        }

        /// <summary>
        /// Gets or sets the script that is to be executed.
        /// </summary>
        /// <value>
        /// The script to be executed.
        /// </value>
        public string Script
        {
            // Script is only read at Compile time; setting it does not recompile, so IsCompiled
            // can stay true for text that was since changed.
            get { return (string)this.GetValue(ScriptProperty); }
            set { this.SetValue(ScriptProperty, value); }
        }

        /// <summary>
        /// Gets the compile errors.
        /// </summary>
        /// <value>
        /// Compile errors.
        /// </value>
        public CompileErrorCollection CompileErrors
        {
            get { return (CompileErrorCollection)this.GetValue(CompileErrorsProperty); }
        }

        /// <summary>
        /// Gets the methods defined in the script.
        /// </summary>
        /// <value>
        /// The methods defined in the script.
        /// </value>
        public MethodCollection Methods
        {
            get { return (MethodCollection)this.GetValue(MethodsProperty); }
        }

        /// <summary>
        /// Gets the assembly references to be used to compile and execute the script.
        /// </summary>
        /// <value>
        /// Assembly references to be used to compile and execute the script.
        /// </value>
        public AssemblyReferenceCollection AssemblyReferences
        {
            get { return this._assemblyReferences; }
        }

        /// <summary>
        /// Gets the object references to be used when running the script.
        /// </summary>
        /// <value>
        /// Objects to be used when running the script.
        /// </value>
        public ObjectReferenceCollection ObjectReferences
        {
            get { return this._objectReferences; }
        }

        /// <summary>
        /// Gets or sets the language of the <see cref="Script"/> used.
        /// </summary>
        /// <value>
        /// The language of the script used.
        /// </value>
        public string Language
        {
            get { return (string)this.GetValue(LanguageProperty); }
            set { this.SetValue(LanguageProperty, value); }
        }

        /// <summary>
        /// Gets or sets a value indicating whether debug mode is enabled.
        /// </summary>
        /// <value>
        ///   <c>true</c> if [enable debug]; otherwise, <c>false</c>.
        /// </value>
        public bool EnableDebug
        {
            get
            {
                return (bool)this.GetValue(ScriptHost.EnableDebugProperty);
            }
            set
            {
                this.SetValue(ScriptHost.EnableDebugProperty, value);
            }
        }

        /// <summary>
        /// Gets or sets a script base class.
        /// </summary>
        /// <value>
        /// Script base class.
        /// </value>
        /// <exception cref="ArgumentException">thrown when specified base class does not inherit ScriptBase</exception>
        public Type ScriptBaseClass
        {
            get
            {
                return this._scriptBaseClass;
            }

            set
            {
                // A null type is rejected with the same exception as a wrong type. The check runs
                // only here, so a new value reaches an existing implementation only when the
                // factory creates a new one on a language change.
                if ((value == null) || !typeof(ActualScriptBase).IsAssignableFrom(value))
                {
                    throw new ArgumentException("Base class must be inherited from ScriptBase");
                }

                this._scriptBaseClass = value;
            }
        }

        /// <summary>
        /// Gets or sets the specific implementation.
        /// </summary>
        /// <value>
        /// The specific implementation.
        /// </value>
        public IScriptHostImplementation Implementation
        {
            get
            {
                return (IScriptHostImplementation)this.GetValue(ImplementationProperty);
            }

            set
            {
                this.SetValue(ImplementationProperty, value);
            }
        }

        /// <summary>
        /// Gets a script executor object corresponding to the <see cref="Script"/>.
        /// </summary>
        /// <value>
        /// The script executor object.
        /// </value>
        /// <returns>script executor object corresponding to the <see cref="Script"/></returns>
        /// <exception cref="ScriptHostException">thrown if script object is invalid</exception>
        public object ScriptObject
        {
            get
            {
                // Returns null rather than compiling when no implementation exists yet, which is
                // the case until Language has been set or Compile has run.
                IScriptHostImplementation impl = this.Implementation;

                if (impl == null)
                {
                    return null;
                }

                // Need to compile first so that the script object exists.
                if (!impl.IsCompiled)
                {
                    // Compile may throw ScriptHostException here, so reading this property can
                    // throw. A failed compile is not an error here; the implementation's
                    // ScriptObject is returned as it stands.
                    this.Compile();
                }

                return impl.ScriptObject;
            }
        }

        /// <summary>
        /// Instantiate compiler and script object to be used according to the language specified.
        /// </summary>
        /// <exception cref="ScriptHostException">thrown if invalid language</exception>
        private void UpdateScriptHostImplementation()
        {
            StructuredTraceSource.Instance.Enter();
            StructuredTraceSource.Instance.TraceInformation("Updating ScriptHost Implementation...");

            IScriptHostImplementation impl = this.Implementation;

            // An existing implementation is kept while it supports the new language, so switching
            // between languages handled by one backend keeps its state. A new one is created only
            // when none exists or the language is not supported.
            if ((impl == null) || !impl.SupportsLanguage(this.Language))
            {
                // Throws for a null Language and for unknown or unsupported languages; the caller
                // sees the factory's exception unchanged.
                impl = ScriptHostImplementationFactory.CreateImplementation(this.Language);
                impl.ScriptBaseClass = this.ScriptBaseClass;
                impl.EnableDebug = this.EnableDebug;
                // Errors are rebound to the new implementation's collection so that bindings show
                // its errors. Methods is not rebound until the next Compile.
                this.SetValue(CompileErrorsProperty, impl.CompileErrors);
            }

            impl.Language = this.Language;

            // Setting Implementation raises OnPropertyChanged, but only a Language change triggers
            // an update, so this does not recurse.
            this.Implementation = impl;

            StructuredTraceSource.Instance.TraceInformation("ScriptHost Implementation updated successfully.");
            StructuredTraceSource.Instance.Leave();
        }

        /// <summary>
        /// Gets a value indicating whether this instance is complied, or not.
        /// </summary>
        /// <returns>
        ///   <c>true</c> if this instance is complied; otherwise, <c>false</c>.
        /// </returns>
        public bool IsCompiled()
        {
            IScriptHostImplementation impl = this.Implementation;
            if (impl == null)
            {
                return false;
            }

            return impl.IsCompiled;
        }

        /// <summary>
        /// Compile with the script hosted.
        /// </summary>
        /// <returns><c>true</c> if script compile succeeded, <c>false</c> if script compile failed.</returns>
        /// <exception cref="ScriptHostException">thrown if script host compilation fails</exception>
        public bool Compile()
        {
            StructuredTraceSource.Instance.Enter();
            StructuredTraceSource.Instance.TraceInformation("(ScriptHost) Compiling script...");

            bool succeeded = false;

            try
            {
                // Runs even when the implementation is current, so the language is synced and, if
                // Language is null or invalid, the exception surfaces from Compile.
                this.UpdateScriptHostImplementation();

                IScriptHostImplementation impl = this.Implementation;
                if (impl != null)
                {
                    // Reset must come before adding references and objects, otherwise entries from
                    // an earlier compile would be added twice.
                    impl.Reset();

                    foreach (AssemblyReference assemblyReference in this._assemblyReferences)
                    {
                        impl.AddReference(assemblyReference);
                    }

                    foreach (ObjectReference objectReference in this._objectReferences)
                    {
                        impl.AddObject(objectReference);
                    }

                    // Script is assigned after references and objects, and Compile runs last, so
                    // the backend sees the complete input.
                    impl.Language = this.Language;
                    impl.Script = this.Script;
                    succeeded = impl.Compile();

                    // Methods and errors are published after every compile, including a failed
                    // one, so the error list reflects the latest attempt.
                    this.SetValue(MethodsProperty, impl.Methods);
                    this.SetValue(CompileErrorsProperty, impl.CompileErrors);
                }
            }
            catch (ScriptHostException e)
            {
                // Only ScriptHostException is traced and rethrown; other exceptions pass through
                // without this trace.
                StructuredTraceSource.Instance.TraceInformation(string.Format(System.Globalization.CultureInfo.CurrentCulture,
                    "Failed to compile script: {0}",
                    e.Message));

                // The Leave trace below is skipped when an exception propagates, so Enter and
                // Leave are unpaired in that case.
                throw;
            }

            // This message is written even when compile returned false or no implementation
            // existed; the return value tells which.
            StructuredTraceSource.Instance.TraceInformation("(ScriptHost) Script compiled successfully.");
            StructuredTraceSource.Instance.Leave();

            return succeeded;
        }

        /// <summary>
        /// Raises the <see cref="E:PropertyChanged"></see> event.
        /// </summary>
        /// <param name="e">The instance containing the event data.</param>
        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {
            base.OnPropertyChanged(e);

            // Only Language rebuilds the implementation eagerly. Script, EnableDebug and
            // ScriptBaseClass are picked up later, and the last two only when a new implementation
            // is created.
            if (e.Property.Equals(LanguageProperty))
            {
                // Setting Language to a null or unsupported value throws from the property setter,
                // after the new value has been stored.
                this.UpdateScriptHostImplementation();
            }
        }

        #region IScriptHost Members

        /// <summary>
        /// Gets or sets a value indicating whether [enable debug].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [enable debug]; otherwise, <c>false</c>.
        /// </value>
        bool IScriptHost.EnableDebug
        {
            get
            {
                return this.EnableDebug;
            }

            set
            {
                this.EnableDebug = value;
            }
        }

        /// <summary>
        /// Gets or sets the specific implementation.
        /// </summary>
        /// <value>
        /// The specific implementation.
        /// </value>
        IScriptHostImplementation IScriptHost.Implementation
        {
            get
            {
                return this.Implementation;
            }

            set
            {
                this.Implementation = value;
            }
        }

        #endregion
    }
}

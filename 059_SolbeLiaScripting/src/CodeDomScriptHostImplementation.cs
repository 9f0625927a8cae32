using System;
using System.Text;
using System.CodeDom;
using System.CodeDom.Compiler;
using System.Reflection;
using System.IO;
using System.Globalization;

using Microsoft.CSharp;
using Microsoft.VisualBasic;

using SolbeLia.Interfaces.Scripting;
using SolbeLia.Library.Diagnostics;

namespace SolbeLia.Scripting
{
	/// <summary>
    /// An IScriptHostImplementation based on the CodeDom system.
	/// </summary>
	public sealed class CodeDomScriptHostImplementation : IScriptHostImplementation
	{
        #region PRIVATE

        private string _language;

        private string _script;

		private bool _isCompiled;

        private Assembly _resultAssembly;

        private AssemblyReferenceCollection _assemblyReferences = new AssemblyReferenceCollection();

        private ObjectReferenceCollection _objectReferences = new ObjectReferenceCollection();

        private ActualScriptBase _scriptObject;

        private Type _scriptBaseClass = typeof(ActualScriptBase);

        private CompileErrorCollection _compileErrors = new CompileErrorCollection();

        private MethodCollection _methods = new MethodCollection();

        private bool _enableDebug;

        #endregion

        #region IScriptHostImplementation Members

        #region Interface Properties

        string IScriptHostImplementation.Language
        {
            get { return _language; }

            set { _language = value; }
        }

        string IScriptHostImplementation.Script
        {
            get { return _script; }

            set
            {
                _script = value;

                // Any script change invalidates the compiled state, so callers must call Compile()
                // again before Invoke can rely on it; the old script object stays referenced until
                // then.
                _isCompiled = false;
            }
        }

        /// <summary>
        /// Reset clears the collections but leaves _isCompiled, _scriptObject and _resultAssembly
        /// as they were, so a previously compiled object can still be invoked after a reset.
        /// </summary>
        void IScriptHostImplementation.Reset()
        {
            StructuredTraceSource.Instance.TraceInformation("Resetting ScriptHostImplementation");

            _language = null;

            _script = null;

            _objectReferences.Clear();

            _assemblyReferences.Clear();

            _compileErrors.Clear();

            _methods.Clear();
        }

        bool IScriptHostImplementation.IsCompiled
        {
            get { return _isCompiled; }
        }

        bool IScriptHostImplementation.Compile()
        {
            StructuredTraceSource.Instance.Enter();

            // Cleared first so that an exception thrown by any later step leaves the host
            // reporting not compiled.
            _isCompiled = false;

            StructuredTraceSource.Instance.TraceInformation("(CodeDomImplementation) Compiling Script");

            // The CodeSnippetCompileUnit encapsulates the user-defined script.
            CodeSnippetCompileUnit snippet = new CodeSnippetCompileUnit(_script);

            // CodeDom runs in two stages: the first generates all types
            // in a unit, the second step compiles these types. This allows 
            // a developer to mix several languages in one assembly. Because 
            // of this, we need to add the assembly reference to both 
            // compile units.

            // AddAssemblyReferences() transfers all assembly references to the snippet unit
            AddAssemblyReferences(snippet);

            // Create a standard code unit that has a class, based on the
            // script base class. The script will be put into this class.
            CodeCompileUnit dom = new CodeCompileUnit();

            // AddAssemblyReferences() transfers all assembly references to the compile unit
            AddAssemblyReferences(dom);

            // CreateNamespace() adds a namespace, and some general
            // imports to the code unit.
            CodeNamespace ns = CreateNamespace(dom);

            // CreateScriptClass() creates a new class that has to be the base 
            // class of the script objects. Inside this class, the script
            // is put afterwards.
            CodeTypeDeclaration codeClass = CreateScriptClass(ns);

            // AddObjectReferences() creates a property in the code class for
            // each object reference that must be accessible in the script.
            AddObjectReferences(codeClass);

            // Compile() creates an assembly from the combined snippet
            // unit.
            CompilerResults result = Compile(snippet, dom);

            // UpdateErrors() extracts errors and warnings. If an error
            // is present, the result is false.
            if (UpdateErrors(result) == false)
            {
                // On failure this returns before Leave() is traced, so the Enter/Leave pair is
                // unbalanced for failed compiles and for thrown exceptions.
                return false;
            }

            // InstantiateScriptObject() creates a new instance of the script object.
            InstantiateScriptObject(result);

            // UpdateMethodsAndParameters() creates a collection with information
            // about the methods and parameters available in the script. Later,
            // this information can be used to obtain the number and types of
            // parameters of a method.
            UpdateMethodsAndParameters();

            _isCompiled = true;

            StructuredTraceSource.Instance.TraceInformation("(CodeDomImplementation) Script compiled successfully, result={0}",
                new object[] { _isCompiled });

            StructuredTraceSource.Instance.Leave();

            return _isCompiled;
        }

        void IScriptHostImplementation.AddReference(AssemblyReference Reference)
        {
            _assemblyReferences.Add(Reference);
        }

        void IScriptHostImplementation.AddObject(ObjectReference Reference)
        {
            _objectReferences.Add(Reference);
        }

        object IScriptHostImplementation.Invoke(string methodName, object parameter)
        {
            if (parameter != null)
            {
                // A single null argument is passed on as a null array, which Invoke treats as a
                // call with no arguments.
                return ((IScriptHostImplementation)this).Invoke(methodName, new object[] { parameter });
            }

            return ((IScriptHostImplementation)this).Invoke(methodName, null);
        }

        object IScriptHostImplementation.Invoke(string methodName, object[] parameters)
        {
            object result = null;

            #region TryToGetParameters

            object[] invokeParameters = parameters;

            // Create an empty parameter array if 'null' is specified.
            if (invokeParameters == null)
            {
                invokeParameters = new object[0];
            }

            // Create an array of types
            Type[] parameterTypes;

            // This tests the original argument rather than invokeParameters, so a null array
            // yields an empty type list and looks up the parameterless overload.
            if (parameters == null)
            {
                parameterTypes = new Type[0];
            }
            else
            {
                parameterTypes = new Type[parameters.Length];

                // Each argument fills its own slot; a null argument leaves its slot null.
                int i = 0;

                foreach (object par in parameters)
                {
                    if (par != null)
                    {
                        parameterTypes[i] = par.GetType();
                    }
                    else
                    {
                        parameterTypes[i] = null;
                    }
                    i++;
                }
            }
            #endregion

            // GetMethod needs an exact match on the argument types, so an argument whose runtime
            // type differs from the declared parameter type (for example a derived class) is
            // reported as not found.
            try
            {
                // Obtain method description
                MethodInfo method = _scriptObject.GetType().GetMethod(
                    methodName,
                    BindingFlags.Public | BindingFlags.Instance,
                    null,
                    parameterTypes,
                    null);

                if (method == null)
                {
                    throw new ScriptInvocationException(string.Format(CultureInfo.CurrentCulture,
                        "Failed to invoke method {0}: method not found",
                        methodName));
                }

                // Check if the number of parameters match
                ParameterInfo[] methodParameters = method.GetParameters();

                if (methodParameters.Length != invokeParameters.Length)
                {
                    // One null argument against a parameterless method is accepted as a call with
                    // no arguments, matching the single-argument Invoke overload.
                    if ((methodParameters.Length == 0) && (invokeParameters.Length == 1) && (invokeParameters[0] == null))
                    {
                        invokeParameters = new object[0];
                    }
                    else
                    {
                        throw new ScriptInvocationException(string.Format(CultureInfo.CurrentCulture,
                            "Parameter count mismatch when trying to invoke method {0}", methodName));
                    }
                }

                // Check if the types of the parameters match
                for (int i = 0; i < methodParameters.Length; i++)
                {
                    // Null arguments skip the type check and are passed as they are; a null for a
                    // value-type parameter fails inside method.Invoke and ends up wrapped by the
                    // general catch below.
                    if (invokeParameters[i] != null)
                    {
                        if (!methodParameters[i].ParameterType.IsAssignableFrom(invokeParameters[i].GetType()))
                        {
                            throw new ScriptInvocationException(string.Format(CultureInfo.CurrentCulture,
                                "Failed to invoke script method, parameter {0} is of invalid type", i));
                        }
                    }
                }

                result = method.Invoke(_scriptObject, invokeParameters);
            }
            catch (ScriptInvocationException ex)
            {
                // Rethrowing with "throw ex" resets the stack trace to this line.
                throw ex;
            }
            catch (Exception ex)
            {
                // Every other failure, including exceptions thrown by the script itself (which
                // reach here as TargetInvocationException), is wrapped so callers only need to
                // handle ScriptInvocationException.
                throw new ScriptInvocationException(string.Format(CultureInfo.CurrentCulture,
                    "Unhandled exception occured when invoking script method: {0}", ex.Message), ex);
            }

            return result;
        }

        ///<summary>
        /// The base class used for the script. The class must inherit from ScriptBase.
        ///</summary>
        public Type ScriptBaseClass
        {
            get { return _scriptBaseClass; }

            // The type is emitted as the base class of the generated class, and
            // InstantiateScriptObject casts the result to ActualScriptBase, so any replacement has
            // to derive from it and provide a constructor that takes an ObjectReferenceCollection.
            set { _scriptBaseClass = value; }
        }

        object IScriptHostImplementation.ScriptObject
        {
            get { return _scriptObject; }
        }

        bool IScriptHostImplementation.SupportsLanguage(string Language)
        {
            // Compared case-insensitively against fixed names; Language must not be null.
            string language = Language.ToUpper(CultureInfo.InvariantCulture);
            if (language == "VB" || language == "C#" || language == "J#")
            {
                return true;
            }

            return false;
        }

        CompileErrorCollection IScriptHostImplementation.CompileErrors
        {
            get { return _compileErrors; }
        }

        MethodCollection IScriptHostImplementation.Methods
        {
            get { return _methods; }
        }

        #endregion

        #endregion

        #region HELPER METHODS

        #region Compilation Helper Methods

        private void AddAssemblyReferences(CodeCompileUnit unit)
        {
            StructuredTraceSource.Instance.TraceInformation("Adding user-defined assembly references");

            // Reference the assembly that holds the script base class
            unit.ReferencedAssemblies.Add(typeof (ActualScriptBase).Assembly.Location);
            
            foreach (AssemblyReference assref in _assemblyReferences)
            {
                try
                {
                    StructuredTraceSource.Instance.TraceInformation(string.Format(CultureInfo.CurrentCulture, "Loading assembly {0}", assref));

                    Assembly assembly = null;
                    // A full name takes precedence over a location. A location that does not exist
                    // is silently skipped rather than reported.
                    if (String.IsNullOrEmpty(assref.FullName))
                    {
                        if (!String.IsNullOrEmpty(assref.Location))
                        {
                            if( File.Exists(assref.Location))
                            {
                                assembly = Assembly.LoadFrom(assref.Location);
                            }
                        }
                    }
                    else
                    {
                        assembly = Assembly.Load(assref.FullName);
                    }

                    if (assembly != null)
                    {
                        // The path of the loaded assembly is recorded, so an assembly found by
                        // name in the GAC is referenced by its GAC path.
                        unit.ReferencedAssemblies.Add(assembly.Location);
                    }

                }
                catch (Exception ex)
                {
                    StructuredTraceSource.Instance.TraceInformation(string.Format(CultureInfo.CurrentCulture, "Failed to add assembly reference: {0}", ex.Message));

                    // Any load failure stops the whole compile; the message shows FullName, which
                    // is empty for references given only by location.
                    throw new ScriptCompilationException(string.Format(CultureInfo.CurrentCulture,
                        "Exception occured when adding assembly reference {0}: {1}", assref.FullName, ex.Message), ex);
                }
            }
        }

        private CodeNamespace CreateNamespace(CodeCompileUnit unit)
        {
            StructuredTraceSource.Instance.TraceInformation("Adding Namespaces and Imports");

            //create a default namespace
            CodeNamespace ns = new CodeNamespace("SolbeLia.Scripting");
            // The generated class lives in SolbeLia.Scripting, so scripts inside that namespace
            // can name it directly.
            unit.Namespaces.Add(ns);

            ns.Imports.Add(new CodeNamespaceImport("System"));

            return ns;
        }

        private CodeTypeDeclaration CreateScriptClass(CodeNamespace ns)
        {
            // create the basic script class that inherits from the Base Script Component (.Net)
            CodeTypeDeclaration codeClass = new CodeTypeDeclaration("ScriptBase");
            ns.Types.Add(codeClass);

            // Add the standard base we use for our Scripting Components
            codeClass.BaseTypes.Add(new CodeTypeReference(ScriptBaseClass));

            StructuredTraceSource.Instance.TraceInformation("Creating Constructor");

            try
            {
                CodeConstructor constructor = new CodeConstructor();
                constructor.Attributes = MemberAttributes.Public;
                constructor.Parameters.Add(
                    new CodeParameterDeclarationExpression(typeof(ObjectReferenceCollection), "objectReferences"));

                // The constructor simply forwards the collection to the base constructor, which
                // throws when it is null.
                constructor.BaseConstructorArgs.Add(
                    new CodeVariableReferenceExpression("objectReferences"));

                codeClass.Members.Add(constructor);
            }
            catch (Exception ex)
            {
                StructuredTraceSource.Instance.TraceInformation(string.Format(CultureInfo.CurrentCulture, "Failed to create constructor: {0}", ex.Message));
                throw new ScriptCompilationException("Failed to create constructor", ex);
            }

            return codeClass;
        }

        private void AddObjectReferences(CodeTypeDeclaration codeClass)
        {
            StructuredTraceSource.Instance.TraceInformation("Adding object references");

            foreach (ObjectReference objRef in _objectReferences)
            {
                Type typeForReference = objRef.InstanceType;

                if (typeForReference == null)
                {
                    // No type defined, use type of given object instance

                    typeForReference = objRef.Instance.GetType();
                }

                try
                {
                    // The script accesses objects that are in the script base class through
                    // properties that are defined in that base class. These properties
                    // are defined using the same name as the object reference.
                    CodeMemberProperty property = new CodeMemberProperty();
                    // The property name is used unchanged as an identifier, so a reference name
                    // that is not a valid identifier in the chosen language only fails later, as a
                    // compile error.
                    property.Name = objRef.Name;
                    property.HasGet = true;
                    // Only the access bits are replaced, so the other default attribute flags are
                    // kept. GetObject returns null for an unknown name, and the cast then yields
                    // null or fails for value types.
                    property.Attributes = (property.Attributes & ~MemberAttributes.AccessMask) | MemberAttributes.Public;
                    property.Type = new CodeTypeReference(typeForReference);

                    CodeMethodInvokeExpression getObject = new CodeMethodInvokeExpression(
                        new CodeThisReferenceExpression(),
                        "GetObject",
                        new CodeExpression[] { new CodePrimitiveExpression(objRef.Name) });

                    CodeMethodReturnStatement returnStatement = new CodeMethodReturnStatement(
                        new CodeCastExpression(
                        typeForReference,
                        getObject));

                    property.GetStatements.Add(returnStatement);

                    codeClass.Members.Add(property);
                }
                catch (Exception ex)
                {
                    StructuredTraceSource.Instance.TraceInformation(string.Format(CultureInfo.CurrentCulture, "Failed to add parameter {0}: {1}", objRef.Name, ex.Message));

                    throw new ScriptCompilationException(string.Format(CultureInfo.CurrentCulture,
                        "Failed to add parameter {0}", objRef.Name), ex);
                }
            }
        }

        private CompilerResults Compile(CodeCompileUnit snippetUnit, CodeCompileUnit domUnit)
        {
            StructuredTraceSource.Instance.TraceInformation("Generating code");

            // Language is passed directly to CreateProvider; a name with no registered provider
            // throws a ConfigurationException here, outside any error collection.
            CodeDomProvider codeProvider = CodeDomProvider.CreateProvider(_language);

            StringWriter writer = new StringWriter(new StringBuilder(), CultureInfo.InvariantCulture);

            // Create code options
            CodeGeneratorOptions options = new CodeGeneratorOptions();

            // Generate the code
            codeProvider.GenerateCodeFromCompileUnit(snippetUnit, writer, options);
            // The generated source is written only into this writer and never read, so generation
            // serves as an early failure check; compilation uses the DOM units themselves.
            codeProvider.GenerateCodeFromCompileUnit(domUnit, writer, options);

            StructuredTraceSource.Instance.TraceInformation("Compiling assembly");

            // Compile

            // Prepare parameters
            CompilerParameters param = new CompilerParameters();
            param.GenerateInMemory = false;
            // TempFiles are kept together with debug information when EnableDebug is set, so the
            // generated source can be debugged. A missing TEMP variable passes
            // null.
            param.TempFiles = new TempFileCollection(System.Environment.GetEnvironmentVariable("TEMP"), _enableDebug);
            param.IncludeDebugInformation = _enableDebug;

            return codeProvider.CompileAssemblyFromDom(param, new CodeCompileUnit[] { snippetUnit, domUnit });
        }

        private bool UpdateErrors(CompilerResults result)
        {
            _compileErrors.Clear();

            if (result.Errors.HasErrors)
            {
                // Only errors are collected; warnings are dropped. The collection is cleared
                // first, so only errors from this compile are reported.
                foreach (CompilerError error in result.Errors)
                {
                    if (!error.IsWarning)
                    {
                        StructuredTraceSource.Instance.TraceInformation(string.Format(
                            CultureInfo.CurrentCulture, "Compile error: {0}", error.ErrorText));

                        CompileError err = new CompileError();
                        err.Description = error.ErrorText;
                        err.LineNumber = error.Line;
                        err.Column = error.Column;

                        _compileErrors.Add(err);
                    }
                }

                StructuredTraceSource.Instance.TraceInformation("Compile error...");

                // The previous script object is released only on failure; a successful compile
                // overwrites it.
                _scriptObject = null;

                return false;
            }

            return true;
        }

        private void InstantiateScriptObject(CompilerResults result)
        {
            _resultAssembly = result.CompiledAssembly;

            string typeName = "Script";
            // The name is looked up without a namespace, so the script must declare Script in the
            // global namespace.
            Type scriptType = _resultAssembly.GetType(typeName);

            if (scriptType == null)
            {
                throw new ScriptCompilationException(string.Format(
                    "Type {0} was not found in compiled script!", typeName));
            }

            try
            {
                // If Script has no constructor taking ObjectReferenceCollection, GetConstructor
                // returns null and the resulting NullReferenceException is wrapped below. The
                // host's live collection is shared, so objects added later are visible through
                // GetObject.
                _scriptObject = (ActualScriptBase)scriptType.GetConstructor(new Type[] { typeof(ObjectReferenceCollection) }).Invoke(new object[] { _objectReferences });
            }
            catch (Exception ex)
            {
                throw new ScriptCompilationException(string.Format(CultureInfo.CurrentCulture,
                    "Failed to instantiate script object: {0}", ex.Message), ex);
            }
        }

        private void UpdateMethodsAndParameters()
        {
            StructuredTraceSource.Instance.TraceInformation("Obtaining method information...");

            // This includes inherited public methods such as those from ActualScriptBase and
            // System.Object, as well as property accessors. _methods is cleared first, so
            // recompiling does not add duplicates.
            _methods.Clear();
            MethodInfo[] methods = _scriptObject.GetType().GetMethods();

            foreach (MethodInfo info in methods)
            {
                Method method = new Method();
                method.Name = info.Name;
                StructuredTraceSource.Instance.TraceInformation(method.Name);

                ParameterInfo[] parameters = info.GetParameters();

                foreach (ParameterInfo parInfo in parameters)
                {
                    Parameter param = new Parameter();
                    param.Name = parInfo.Name;
                    // Only the short type name is recorded, so types with the same name in
                    // different namespaces cannot be told apart.
                    param.ParameterTypeName = parInfo.ParameterType.Name;

                    method.Parameters.Add(param);

                    StructuredTraceSource.Instance.TraceInformation(param.Name);
                    StructuredTraceSource.Instance.TraceInformation(param.ParameterTypeName);
                }

                _methods.Add(method);
            }
        }

        #endregion

        #endregion

        /// <summary>
        /// Enable debug symbols to debug BaseClass script
        /// </summary>
        public bool EnableDebug
        {
            get { return this._enableDebug; }
            set { this._enableDebug = value; }
        }
	}
}

/*
 * Hosts VBScript or JScript code through the COM Script Control behind the
 * IScriptHostImplementation interface. Callers set Language and Script, register objects with
 * AddObject, then call Compile. Compile may append helper code supplied by the base class, loads
 * the script into a freshly reset control, records the control's procedure names into Methods and
 * adds the registered objects. Invoke then calls a named procedure by late binding on the
 * control's code object, or evaluates an expression when no procedure has that name. A nullable
 * flag tracks compile state: setting Language or Script marks the script uncompiled, and Compile
 * holds the flag at null while it runs.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Text;
using System.Globalization;
using System.Runtime.InteropServices;
using System.ComponentModel;
using MSScriptControl;
using SolbeLia.Interfaces.Scripting;
using System.Reflection;
using System.Diagnostics;
using SolbeLia.Library.Diagnostics;

namespace SolbeLia.Scripting
{
    public sealed class WScriptScriptHostImplementation : IScriptHostImplementation
    {
        #region Member variables

        /// <summary>
        /// Created once in the constructor and kept for the life of the instance; Reset and Compile
        /// clear its loaded code instead of replacing it.
        /// </summary>
        MSScriptControl.ScriptControl _scriptControl;
        string _language;
        string _script;
        /// <summary>
        /// Null means a Compile is running or ended in an exception; IsCompiled reports null as
        /// false.
        /// </summary>
        bool? _isCompiled;
        /// <summary>
        /// The code object captured after the last AddCode that succeeded; it is cleared when
        /// Compile starts, so it stays null if compilation throws.
        /// </summary>
        object _scriptObject;
        AssemblyReferenceCollection _assemblyReferences = new AssemblyReferenceCollection();
        ObjectReferenceCollection _objectReferences = new ObjectReferenceCollection();
        CompileErrorCollection _compileErrors = new CompileErrorCollection();
        MethodCollection _methods = new MethodCollection();
        /// <summary>
        /// The default, object, has no GetVBScriptEquivalentBaseClassMethods, so Compile appends
        /// nothing unless a caller sets a type that declares that public static method.
        /// </summary>
        Type _scriptBaseClass = typeof(object);
        bool _enableDebug;

        #endregion

        #region Construction / Destruction

        public WScriptScriptHostImplementation()
        {
            _scriptControl = new MSScriptControl.ScriptControl();
            // Lets the script engine display user-interface elements such as message boxes.
            _scriptControl.AllowUI = true;
        }

        #endregion

        #region IScriptHostImplementation Members

        string IScriptHostImplementation.Language
        {
            get { return _language; }
            set
            {
                _language = value;
                _scriptControl.Language = value;
                // Changing the language sets the control's language immediately, but previously
                // added code stays loaded until Reset or the next Compile.
                _isCompiled = false;
            }
        }

        string IScriptHostImplementation.Script
        {
            get { return _script; }
            set
            {
                _script = value;
                _isCompiled = false;
            }
        }

        /// <summary>
        /// Object references are cleared too, so AddObject calls must be repeated before the next
        /// Compile; ScriptBaseClass and EnableDebug keep their values.
        /// </summary>
        void IScriptHostImplementation.Reset()
        {
            _language = null;
            _script = null;
            _isCompiled = false;
            _assemblyReferences.Clear();
            _objectReferences.Clear();
            _compileErrors.Clear();
            _methods.Clear();
            _scriptControl.Reset();
        }

        bool IScriptHostImplementation.IsCompiled
        {
            get
            {
                if (_isCompiled.HasValue == false)
                    return false;
                return _isCompiled.Value;
            }
        }

        bool IScriptHostImplementation.Compile()
        {
            _isCompiled = null;
            _scriptObject = null;
            _compileErrors.Clear();
            _methods.Clear();
            try
            {
                //check whether there's an extra method that needs to be injected
                //into the script in order to emulate base class behaviour
                if (_scriptBaseClass != null)
                {
                    // The method's result is cast to Dictionary<string,string>: each key is text
                    // searched for in the script, and its value is code appended when that text is
                    // absent. For example, a key "Sub Init" missing from the script causes its
                    // value to be appended after a line break.
                    MethodInfo getVBScriptEquivalentMethodsMethod = _scriptBaseClass.GetMethod("GetVBScriptEquivalentBaseClassMethods", BindingFlags.Public | BindingFlags.Static);
                    if (getVBScriptEquivalentMethodsMethod != null)
                    {
                        try
                        {
                            // A null script, a failed cast or an exception from the method is
                            // caught below and only traced, and compilation goes on with whatever
                            // was appended so far.
                            foreach (var kvp in (Dictionary<string, string>)getVBScriptEquivalentMethodsMethod.Invoke(null, new object[] { }))
                            {
                                //if the kvp key is found in the script, we can skip...
                                if (_script.Contains(kvp.Key))
                                {
                                    continue;
                                }
                                else
                                {
                                    // The script string is rebuilt for each missing entry, so code
                                    // appended for one key is already visible to the Contains
                                    // checks of the keys that follow.
                                    StringBuilder scriptBuilder = new StringBuilder(_script);
                                    scriptBuilder.AppendLine();
                                    scriptBuilder.Append(kvp.Value);
                                    _script = scriptBuilder.ToString();
                                }
                            }     
                        }
                        catch (Exception)
                        {
                            StructuredTraceSource.Instance.TraceData(TraceEventType.Error, 0, "Failed to get VBScript equivalent methods!");
                        }
                    }   
                }                
                // Resetting first stops repeated Compile calls from stacking definitions, but it
                // also drops added objects, which is why they are added again after loading. A
                // COMException carrying the code 0x800A03EA sets the flag to false and lets
                // Compile continue. Any other COMException propagates.
                _scriptControl.Reset();
                _scriptControl.AddCode(_script);
                _scriptObject = _scriptControl.CodeObject;
            }
            catch (COMException ex)
            {
                //handle special corner-cases...
                //ErrorCode fields are in signed format i.e. HRESULT - need to convert to unsigned
                if ((uint)ex.ErrorCode == 0x800A03EAu)
                    _isCompiled = false;
                else
                    throw ex;                    
            }
            catch (Exception ex)
            {
                //add the message as an error, so it can be used by the caller
                var compileError = new CompileError();
                // The error record carries only the exception message, with no position.
                compileError.Description = ex.Message;
                _compileErrors.Add(compileError);

                StructuredTraceSource.Instance.TraceInformation("Compile error: " + ex.Message + ex.StackTrace);
                // The error stays in CompileErrors for the caller after this throw, and the flag
                // stays null, so IsCompiled returns false.
                throw new ScriptCompilationException("Failed to compile script", ex);
            }

            // Runs after a 0x800A03EA failure as well, so Methods lists whatever procedures the
            // control already holds. Methods is cleared at the start of each Compile.
            foreach (Procedure procedure in _scriptControl.Procedures)
            {
                Method m = new Method();
                m.Name = procedure.Name;
                _methods.Add(m);
            }

            foreach (ObjectReference reference in _objectReferences)
            {
                // Passing true makes the object's members callable from the script without naming
                // the object.
                _scriptControl.AddObject(reference.Name, reference.Instance, true);
            }

            // A run counts as compiled only if the flag is still null and no errors were recorded.
            // After the special COM error the flag is already false, so Compile returns false.
            if (!_isCompiled.HasValue && _compileErrors.Count == 0)
                _isCompiled = true;
            return ((IScriptHostImplementation)this).IsCompiled;
        }

        void IScriptHostImplementation.AddReference(AssemblyReference reference)
        {
            _assemblyReferences.Add(reference);
        }

        void IScriptHostImplementation.AddObject(ObjectReference reference)
        {
            _objectReferences.Add(reference);
        }

        object IScriptHostImplementation.Invoke(string methodName, object parameter)
        {
            // A single argument is wrapped in a one-element array, so a null argument arrives as
            // {null}. The array overload accepts that form for procedures without parameters.
            return ((IScriptHostImplementation)this).Invoke(methodName, new object[] { parameter });
        }

        object IScriptHostImplementation.Invoke(string methodName, object[] parameters)
        {
            // CodeObject is read fresh here instead of using the field captured by Compile, so the
            // call runs against whatever code the control holds now.
            object scriptObject = _scriptControl.CodeObject;
            object invResult = null;

            //for VBScript, named arguments work, but the underlying MSScripControl library raises
            //an exception, since the Procedure.NumArgs value is returned a 0, so need to cope with this
            //scenario
            if (parameters == null)
                parameters = new object[] { };

            try
            {
                //algorithm -
                //iterate the procedures, looking for the method
                //if found, use the normal method call approach
                //if not found, try evaluating "methodName(argValue)"
                bool isFound = false;
                foreach (Procedure procedure in _scriptControl.Procedures)
                {
                    // Names are matched exactly, including case. A name that matches no procedure
                    // this way falls through to the Eval path.
                    if (procedure.Name.Equals(methodName))
                    {
                        isFound = true;
                        // For example, NumArgs 0 with {null} is reduced to an empty array, while
                        // NumArgs 1 with an empty array throws.
                        if (procedure.NumArgs != parameters.Length)
                        {
                            //if we have zero arguments, and the single parameter is null, we allow it (short-circuit it).
                            //else, raise an exception
                            if (procedure.NumArgs == 0 && parameters.Length == 1 && parameters[0] == null)
                                parameters = new object[] { };
                            else
                                throw new ScriptInvocationException("Parameter count mismatch when trying to invoke script method");
                        }
                        // The call is late-bound through reflection on the COM code object, with
                        // the parameters passed positionally and the invariant culture.
                        invResult = scriptObject.GetType().InvokeMember(methodName,
                            System.Reflection.BindingFlags.InvokeMethod, null, scriptObject, parameters, CultureInfo.InvariantCulture);                        
                        break;
                    }
                }
                // With no matching procedure, the name is evaluated as an expression. Only the
                // first parameter is formatted into the text, in its default string form: method
                // "Len" with parameter 5 gives Eval("Len(5)"), and any further parameters are not
                // used.
                if (!isFound)
                {
                    if (parameters != null && parameters.Length > 0)
                        invResult = _scriptControl.Eval(string.Format("{0}({1})", methodName, parameters[0]));
                    else
                        invResult = _scriptControl.Eval(methodName);
                }
            }
            catch (Exception ex)
            {
                StructuredTraceSource.Instance.TraceInformation(ex.Message);
                // Every failure is wrapped in a new ScriptInvocationException, including the
                // count-mismatch ScriptInvocationException thrown inside the try.
                throw new ScriptInvocationException(string.Format(CultureInfo.CurrentCulture, "Unhandled exception occured during script invocation: {0}", ex.Message), ex);
            }
            return invResult;
        }

        object IScriptHostImplementation.ScriptObject
        {
            get { return _scriptObject; }
        }

        bool IScriptHostImplementation.SupportsLanguage(string language)
        {
            // Upper-casing with the invariant culture makes the match case-insensitive. A null
            // language throws NullReferenceException here.
            switch (language.ToUpper(CultureInfo.InvariantCulture))
            {
                case "VBSCRIPT":
                case "JSCRIPT":
                    return true;
                default:
                    return false;
            }            
        }

        CompileErrorCollection IScriptHostImplementation.CompileErrors
        {
            get { return _compileErrors; }
        }

        MethodCollection IScriptHostImplementation.Methods
        {
            get { return _methods; }
        }

        Type IScriptHostImplementation.ScriptBaseClass
        {
            get { return _scriptBaseClass; }
            set { _scriptBaseClass = value; }
        }

        #endregion

        public bool EnableDebug
        {
            get { return _enableDebug; }
            set { _enableDebug = value; }
        }
    }
}

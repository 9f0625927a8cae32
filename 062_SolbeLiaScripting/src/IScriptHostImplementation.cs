using System;

using SolbeLia.Library.Diagnostics;

namespace SolbeLia.Scripting {
    /// <summary>
    /// The interface defined to implement the script host.
    /// </summary>
    public interface IScriptHostImplementation {

        /// <summary>
        /// The language to be scripted in.
        /// </summary>
        string Language {
            get;
            set;
        }

        /// <summary>
        /// A supported script language
        /// </summary>
        /// <param name="language"></param>
        /// <returns></returns>
        bool SupportsLanguage(string language);

        /// <summary>
        /// The script.
        /// </summary>
        string Script {
            // Setting the script may change IsCompiled; a caller should check it before invoking.
            get;
            set;
        }

        /// <summary>
        /// Write the script to an accessible file system based on
        /// the language.
        /// </summary>
        void Reset();

        /// <summary>
        /// A value indicating whether the script is outdated or has had
        /// updates that need to be compiled.
        /// </summary>
        bool IsCompiled {
            // A false value here means Compile has to run again before ScriptObject and Invoke
            // reflect the current Script.
            get;
        }

        /// <summary>
        /// Compile a script and return true or false on success,
        /// may raise exception on errors.
        /// </summary>
        /// <remarks>
        /// It is better to raise exceptions if anything other than
        /// Success has happened, this way you can avoid having dozens
        /// of properties to query... If you don't mess it up, just use
        /// SupportsLanguage... this should only be an issue for debugging
        /// or compiling/ a script.
        /// </remarks>
        bool Compile();

        /// <summary>
        /// The script base class for the derived script objec.
        /// </summary>
        Type ScriptBaseClass {
            // The type given here is expected to be a base such as ActualScriptBase, whose
            // constructor needs an ObjectReferenceCollection.
            get;
            set;
        }

        /// <summary>
        /// A collection of errors or empty.
        /// </summary>
        CompileErrorCollection CompileErrors {
            get;
        }

        /// <summary>
        /// A collection of methods extracted from compiling 
        /// the script.
        /// </summary>
        MethodCollection Methods {
            get;
        }

        /// <summary>
        /// Add an object for the script to use.
        /// </summary>
        /// <param name="reference"></param>
        void AddObject(ObjectReference reference);

        /// <summary>
        /// Add a reference to an assembly.
        /// </summary>
        /// <param name="reference"></param>
        void AddReference(AssemblyReference reference);

        /// <summary>
        /// Invoke the method by the given name and pass the single parameter.
        /// </summary>
        object Invoke(string methodName, object parameter);

        /// <summary>
        /// Invoke the method by the given name with the given number and types of parameters.
        /// </summary>
        object Invoke(string methodName, object[] parameters);

        /// <summary>
        /// Access to the compiled script.
        /// </summary>
        object ScriptObject {
            get;
        }

        /// <summary>
        /// Whether or not to enable debug (i.e. don't cache compiled scripts by serializing them out to files)
        /// </summary>
        bool EnableDebug {
            get;
            set;
        }
    }
}

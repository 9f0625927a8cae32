using System;
using System.Text;
using System.Reflection;
using System.Diagnostics;
using System.Collections.Generic;
using SolbeLia.Library.Diagnostics;

namespace SolbeLia.Scripting {
    using System;

    /// <summary>
    /// The ActualScriptBase represents the contract supported by all
    /// compiled scripts in a host environment.  It is used to
    /// describe the default serialized script within the host
    /// applications.
    /// For example, a host application may serialize a database tooling or repetition
    /// script with this base class ( <see cref="ActualScriptBase"/> ).  The final
    /// script will include this base class in order to access host resources
    /// during the tooling or repetition script execution.
    /// </summary>
    public class ActualScriptBase {
        /// <summary>
        /// A collection of objects made available to the scripting
        /// environment, names made available to the script by the host
        /// are used as the object name to provide an API and access
        /// to a compiled object instance.  Using an IDE or the
        /// Sript Atom editor may cause name confusion when editing the
        /// script, but the name is necessary to implement an 
        /// obfuscated object contract, allowing the script author to
        /// initialize the object before the script object is compiled.
        /// </summary>
        ObjectReferenceCollection _objectReferences;

        /// <summary>
        /// Construct the script environment using the collection of
        /// named referenced properties.
        /// </summary>
        /// <param name="objectReferences"></param>
        public ActualScriptBase(ObjectReferenceCollection objectReferences) {
            // ensure object references is set to a collection type.
            if (objectReferences == null)
                throw new ArgumentNullException("objectReferences");

            // set the collection.
            _objectReferences = objectReferences;
        }

        /// <summary>
        /// Used by derived scripted classes to retrieve a named object
        /// made available by the host.
        /// </summary>
        protected object GetObject(string name) {
            // within the ObjectReferencesCollection (found in the assembly built up for the base class
            // of the actual script at run-time) find and return the object based on the referenced name.
            foreach (ObjectReference reference in _objectReferences) {
                // compare the current object reference name to the name.
                if (reference.Name.Equals(name)) {
                    // found the reference, return this instance of the object reference.
                    return reference.Instance;
                }
            }

            //Could not find the object
            return null;
        }

        #region Public Methods available to scripting environment
        /// <summary>
        /// Used for any initialization of the script
        /// </summary>
        public virtual void InitializeScript() {
        }

        /// <summary>
        /// Used for any closing  of the script
        /// </summary>
        public virtual void TerminateScript() {
        }


        /// <summary>
        /// Returns the system date on the computer.
        /// </summary>
        /// <returns></returns>
        public virtual string GetDate() {
            // The format "yyy" prints at least three year digits, so a four-digit year still shows
            // in full, giving for example "05.03.2024".
            return DateTime.Now.ToString("dd.MM.yyy");
        }

        /// <summary>
        /// Gets called when member changes sa its selection in the workplane
        /// </summary>
        public virtual void OnSelectionsChanged() {
        }


        /// <summary>
        /// Returns the next number from the given number range.
        /// </summary>
        /// <returns></returns>
        public string GetNextNumberBy(string generatorId) {
            // This only forwards to GetNextNumber(string), so both names hit the same lookup and
            // fail in the same way.
            return this.GetNextNumber(generatorId);
        }

        /// <summary>
        /// Returns the next number from the given number range.
        /// </summary>
        /// <returns></returns>
        public string GetNextNumber(string generatorId) {
            //make an array with the generatorId parameter from the signature
            object[] parameters = new object[] { generatorId };


            //Set empty string as default return value for compiling
            string getNextNumberResult = string.Empty;


            //Get object out from environment referencelist
            //add this list to the script for access
            object obveVikReference = this.GetObject("ObveVik");
            // Lookup is by exact, case-sensitive name and returns the first match, so a missing
            // "ObveVik" entry fails here before any reflection call.
            if (obveVikReference == null) {
                //It's necessary to have this object for the function - if not
                //there is a we break all steps
                throw new ScriptInvocationException("Could not find ObveVik api object.");
            }


            //invoke Method GetNextNumber with a try/catch block for exeption handling that can be
            //possibly raised inside code
            try {
                //Invoke the GetNextNumber Mehtodnumber using a binding interface
                //The method needs a object and a array of parameters to execute - extract the return value
                //in getNExtNumberResult string
                getNextNumberResult = (string)obveVikReference.GetType().InvokeMember("GetNextNumber", BindingFlags.InvokeMethod, null, obveVikReference, parameters);

            } catch (Exception ex) {
                //trace the overall exception
                StructuredTraceSource.Instance.TraceData(TraceEventType.Error, 0, ex);

                //rethrow the exception to the caller
                throw;
            }

            //return result to calling entity
            return getNextNumberResult;
        }

        /// <summary>
        /// Returns the next number from the given number range.
        /// </summary>
        /// <returns></returns>
        public string GetNextNumber() {
            //make an empty parameter array
            object[] parameters = new object[] { };


            //Set empty string as default return value for compiling
            string getNextNumberResult = string.Empty;


            //Get object out from environment referencelist
            //add this list to the script for access
            object obveVikReference = this.GetObject("ObveVik");
            // This overload uses the same "ObveVik" lookup and failure as the string overload;
            // only the parameter array differs.
            if (obveVikReference == null) {
                //It's necessary to have this object for the function - if not
                //there is a we break all steps
                throw new ScriptInvocationException("Could not find ObveVik api object.");
            }


            //invoke Method GetNextNumber with a try/catch block for exeption handling that can be
            //possibly raised inside code
            try {
                //Invoke the GetNextNumber Mehtodnumber using a binding interface
                //The method needs a object and a array of parameters to execute - extract the return value
                //in getNExtNumberResult string
                getNextNumberResult = (string)obveVikReference.GetType().InvokeMember("GetNextNumber", BindingFlags.InvokeMethod, null, obveVikReference, parameters);

            } catch (Exception ex) {
                //trace the overall exception
                StructuredTraceSource.Instance.TraceData(TraceEventType.Error, 0, ex);

                //rethrow the exception to the caller
                throw;
            }

            //return result to calling entity
            return getNextNumberResult;
        }

        #endregion

        #region Debugging - VBScript equivalent
          /// <summary>
        /// Returns the VBScript equivalent of all these base class implemented methods.
        /// </summary>
        /// <returns></returns>
        public static Dictionary<string, string> GetVBScriptEquivalentBaseClassMethods() {
            // The keys are the signatures shown to script authors; Add throws if a key repeats, so
            // each one must stay unique.
            Dictionary<string, string> vbScriptEquivalents = new Dictionary<string, string>();


            StringBuilder getDate = new StringBuilder();
            getDate.AppendLine("Function GetDate()");
            // FormatDateTime with 2 gives the locale's short date, which need not match the
            // "dd.MM.yyy" text that GetDate returns.
            getDate.AppendLine("   GetDate = FormatDateTime(Now,2)");
            getDate.AppendLine("End Function");
            vbScriptEquivalents.Add("GetDate()", getDate.ToString());

            StringBuilder getNextNumber = new StringBuilder();
            getNextNumber.AppendLine("Function GetNextNumber()");
            getNextNumber.AppendLine("   GetNextNumber = ObveVik.GetNextNumber()");
            getNextNumber.AppendLine("End Function");
            vbScriptEquivalents.Add("GetNextNumber()", getNextNumber.ToString());


            StringBuilder getNextNumberBy = new StringBuilder();
            getNextNumberBy.AppendLine("Function GetNextNumberBy(generatorId)");
            getNextNumberBy.AppendLine("   GetNextNumberBy = ObveVik.GetNextNumberBy(generatorId)");
            getNextNumberBy.AppendLine("End Function");
            // The key is written without the parameter, while the function it maps to takes
            // generatorId.
            vbScriptEquivalents.Add("GetNextNumberBy()", getNextNumberBy.ToString());
             
            return vbScriptEquivalents;
        }
        #endregion

    }
}

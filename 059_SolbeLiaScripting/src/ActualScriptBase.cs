/*
 * Gives compiled scripts a base class that finds host objects by name in a collection passed at
 * construction, and offers helpers that scripts can call. GetObject walks that collection and
 * supports the number helpers. These late-bind a GetNextNumber call on the object registered as
 * ObveVik, trace any failure and rethrow it. A static table also supplies VBScript bodies for the
 * same helpers, keyed by a signature without arguments.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Reflection;
using System.Reflection.Emit;
using System.Security;
using System.Security.Policy;
using System.Security.Permissions;
using System.Text;

using Microsoft.CSharp;

using SolbeLia.Interfaces.Scripting;
using SolbeLia.Library.Diagnostics;

namespace SolbeLia.Scripting
{
    /// <summary>
    /// Derived script classes pass the object reference collection to the constructor and may
    /// override the empty virtual methods.
    /// </summary>
    public class ActualScriptBase
    {
        #region PRIVATE DATA

        private ObjectReferenceCollection _objectReferences;

        #endregion

        #region PUBLIC

        public ActualScriptBase(ObjectReferenceCollection objectReferences)
        {
            if (objectReferences == null)
            {
                // A null collection is rejected here, so GetObject can iterate _objectReferences
                // without checking it.
                throw new ArgumentNullException ("objectReferences");
            }

            _objectReferences = objectReferences;
        }

        protected object GetObject(string name)
        {
            // The search returns the Instance of the first reference whose Name equals name. Later
            // duplicates are never reached, and an unknown name gives null rather than an
            // exception.
            foreach (ObjectReference objref in _objectReferences)
            {
                if (objref.Name.Equals(name))
                {
                    return objref.Instance;
                }
            }

            return null;
        }

        public virtual void InitializeScript()
        {
        }

        public virtual void TerminateScript()
        {
        }

        public virtual string GetDate()
        {
            // Day and month are padded to two digits and separated by dots; yyy prints the year
            // with at least three digits, so current years appear in full.
            return DateTime.Now.ToString("dd.MM.yyy");
        }

        public virtual void OnSelectionsChanged()
        {

        }

        public string GetNextNumberBy(string generatorId)
        {
            // Only forwards to GetNextNumber(string), so both names behave the same.
            return GetNextNumber(generatorId);
        }

        public string GetNextNumber(string generatorId)
        {
            const int obvevikInvokeMethodNumber = 0;

            // A one-element argument array makes InvokeMember bind to a GetNextNumber overload
            // that takes one argument.
            object[] param = new object[1];
            param[0] = generatorId;
            string result = string.Empty;

            object invokeObject = GetObject("ObveVik");
            // Checked before invoking, so a missing object gives a ScriptInvocationException
            // instead of a NullReferenceException from GetType.
            if (invokeObject == null)
            {
                throw new ScriptInvocationException("Could not find ObveVik api object.");
            }

            try
            {
                // The call is late-bound on the object registered as "ObveVik". A non-string
                // return value throws InvalidCastException, which is logged and rethrown
                // unchanged.
                result = (string)invokeObject.GetType().InvokeMember(
                    "GetNextNumber",
                    BindingFlags.InvokeMethod,
                    null,
                    invokeObject,
                    param);
            }
            catch (Exception ex)
            {
                // The error is logged with event id 0; the bare throw keeps the original exception
                // and stack trace for the caller.
                StructuredTraceSource.Instance.TraceData(TraceEventType.Error, obvevikInvokeMethodNumber, ex);
                throw;
            }

            return result;
        }

        public string GetNextNumber()
        {
            const int obvevikInvokeMethodNumber2 = 0;

            // An empty argument array selects the parameterless GetNextNumber on the ObveVik
            // object.
            object[] param = new object[0];
            string result = string.Empty;

            object invokeObject = GetObject("ObveVik");
            if (invokeObject == null)
            {
                throw new ScriptInvocationException("Could not find ObveVik api object.");
            }
            try
            {
                result = (string)invokeObject.GetType().InvokeMember(
                    "GetNextNumber",
                    BindingFlags.InvokeMethod,
                    null,
                    invokeObject,
                    param);
            }
            catch (Exception ex)
            {
                // Same handling as the one-argument overload: trace the error, then rethrow it
                // unchanged.
                StructuredTraceSource.Instance.TraceData(TraceEventType.Error, obvevikInvokeMethodNumber2, ex);
                throw;
            }

            return result;
        }

        #endregion

        #region Change BaseClass 

        /// <summary>
        /// Get Dictionary with vbscript equivalent scripting methods
        /// </summary>
        public static Dictionary<string, string> GetVBScriptEquivalentBaseClassMethods()
        {
            // The keys are signatures without argument names ("GetNextNumberBy()"), so a lookup
            // has to use exactly these strings. Each body assumes a ObveVik object is
            // available in the VBScript context.
            Dictionary<string, string> result = new Dictionary<string, string>();

            // GetDate
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("Function GetDate()");
            // FormatDateTime with 2 uses the short-date format of the running locale, so it may
            // differ from the fixed pattern of the C# GetDate.
            sb.AppendLine("   GetDate = FormatDateTime(Now,2)");
            sb.AppendLine("End Function");
            result.Add("GetDate()", sb.ToString());

            // GetNextNumber
            sb = new StringBuilder();
            sb.AppendLine("Function GetNextNumber()");
            sb.AppendLine("   GetNextNumber = ObveVik.GetNextNumber()");
            sb.AppendLine("End Function");
            result.Add("GetNextNumber()", sb.ToString());

            // GetNextNumberBy
            sb = new StringBuilder();
            sb.AppendLine("Function GetNextNumberBy(generatorId)");
            // The wrapper passes generatorId through to the ObveVik object's GetNextNumberBy, not
            // to its GetNextNumber.
            sb.AppendLine("   GetNextNumberBy = ObveVik.GetNextNumberBy(generatorId)");
            sb.AppendLine("End Function");
            result.Add("GetNextNumberBy()", sb.ToString());

            // A new dictionary is built on each call, so a caller changing it does not affect
            // other callers.
            return result;
        }

        #endregion
    }
}

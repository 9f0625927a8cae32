/*
 * Classifies a CAD selection by its path: the rule matches when the file name contains a caret and
 * the folder path contains "VC~~". It reads no profile parameters, and it builds its own
 * namespaced XML element with a fresh Id. Defining TRACE keeps the Trace.TraceWarning call below
 * compiled in.
 */
#define TRACE

using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Xml.Linq;
using SolbeLia.Library;

namespace SolbeLia.ObveVik
{
    public class InternallySavedComponentRuleSection : ClassificationRuleSectionBase
    {
        #region Constructors

        public InternallySavedComponentRuleSection(ProfileSection parent, SerializedProfileSection serializedSection)
            : base(parent, serializedSection)
        {
        }

        public InternallySavedComponentRuleSection(ClassificationSection parent, SerializedProfileSection serializedSection)
            : base(parent, serializedSection)
        {
        }

        public InternallySavedComponentRuleSection()
        {
        }

        public InternallySavedComponentRuleSection(XElement element)
            : base(element)
        {
        }

        #endregion

        #region Properties

        public override bool IsStatic
        {
            get
            {
                return true;
            }
        }

        public override IEnumerable<string> ReferencedParameterPaths
        {
            get
            {
                // Empty because AppliesTo reads only the selection's path and no parameters.
                return new string[] { };
            }
        }

        #endregion

        #region Functions

        protected override XElement CreateElement()
        {
            XElement element;

            XNamespace elementNS = XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd");

            XName name = elementNS + "InternallySavedComponentRule";

            XName idName = XNamespace.Get(string.Empty) + "Id";

            XName xsnsName = XNamespace.Get("http://www.w3.org/2000/xmlns/") + "cw";

            // Each call gets a new Guid, so two created elements never share an Id. The xmlns
            // attribute binds the prefix cw to the element's namespace, so the element is written
            // with that prefix.
            element = new XElement(name, new XAttribute(idName, Guid.NewGuid().ToString()), new XAttribute(xsnsName, elementNS.NamespaceName));

            return element;
        }

        #endregion

        #region Methods

        public override bool AppliesTo(Interfaces.Cad.ISelection selection)
        {
            // first check for null selection
            if (selection == null)
            {
                using (new TraceCategory())
                {
                    Trace.TraceWarning("Cannot evaluate rule. Selection is null.");
                }

                // A null selection is logged and treated as not matching instead of throwing.
                return false;
            }

            string fileName = Path.GetFileName(selection.FullPath);
            string path = Path.GetDirectoryName(selection.FullPath);

            // Both tests are case-sensitive. For example, "C:\Data\VC~~01\part^A.prt" matches, but
            // "C:\Data\part^A.prt" does not, because the directory lacks "VC~~".
            return (fileName.Contains("^") & path.Contains("VC~~"));
        }

        #endregion
    }
}

using System.Collections.ObjectModel;

namespace SolbeLia.Scripting {
    /// <summary>
    /// A strongly typed collection of object references.
    /// </summary>
    /// <remarks>
    /// This is strongly-typed for XmlSerialization.
    /// </remarks>
    public class ObjectReferenceCollection : Collection<ObjectReference> {
    }
}

using System.Collections.ObjectModel;

namespace SolbeLia.Scripting{
    /// <summary>
    /// A collection of parameters.
    /// </summary>
    /// <remarks>
    /// This is currently implemented as a typed collection
    /// to facilitate xml serialization.
    /// </remarks>
    public class ParameterCollection : Collection<Parameter> {
	}
}

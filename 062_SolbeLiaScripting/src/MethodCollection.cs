using System.Collections.ObjectModel;

namespace SolbeLia.Scripting {
    /// <summary>
    /// A list of public methods.
    /// </summary>
    /// <remarks>
    /// This is a typed collection to provide for serialization.
    /// </remarks>
    public class MethodCollection : ObservableCollection<Method> {
	}
}

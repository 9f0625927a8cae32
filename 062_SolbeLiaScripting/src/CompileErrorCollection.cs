using System.Collections.ObjectModel;

namespace SolbeLia.Scripting {
    /// <summary>
    /// The CompilerError Collection may cover the CompilerErrorCollection.
    /// </summary>
    /// <remarks>
    /// I started collecting compile errors in a collection other than the
    /// CompilerErrorCollection because I wanted to have a good collection
    /// with features like INotifyPropertyChanged, INotifyCollectionChanged,
    /// etc.
    /// </remarks>
    public class CompileErrorCollection : ObservableCollection<CompileError> {
	}
}

/*
 * Caches one ParameterProxy per parameter path for a selected item, matching paths
 * case-insensitively under the current culture. Reading the string indexer creates and adds a
 * proxy for an unknown path, while Contains only checks and never adds.
 */
using System.Collections.ObjectModel;
using SolbeLia.Data;

namespace SolbeLia.Cad.Proxies
{
    public class ParameterProxyCollection : ObservableCollection<ParameterProxy>
    {
        private SelectedItemProxy _selectedItemProxy;

        public ParameterProxyCollection(SelectedItemProxy selectedItem)
        {
            _selectedItemProxy = selectedItem;
        }

        public SelectedItemProxy SelectedItem
        {
            get { return _selectedItemProxy; }
        }

        public ParameterProxy this[string path]
        {
            get
            {
                var p = this.GetItemByName(path);
                if (p == null)
                {
                    // New proxies are tied to this collection's selected item, and the constructor
                    // reads that item's parameter definition for this path.
                    p = new ParameterProxy(_selectedItemProxy, path);
                    base.Add(p);
                }
                return p;
            }
        }

        private ParameterProxy GetItemByName(string Name)

        {
            foreach (ParameterProxy cp in this)
            {
                if (string.Equals(cp.Path, Name, System.StringComparison.CurrentCultureIgnoreCase)) return cp;
            }
            return null;
        }

        public bool Contains(string Name)
        {
            return (GetItemByName(Name) != null);
        }
    }
}

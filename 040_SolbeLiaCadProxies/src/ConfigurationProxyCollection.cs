/*
 * Keeps the configurations of one selected item, matched by name without regard to case. Add and
 * the string indexer both return the existing entry, or else create a new one and subscribe to its
 * PropertyChanged. Remove unsubscribes the entry before dropping it, so the handler sees
 * IsSelected changes only from current members. The handler keeps a running count of selected
 * entries, which SelectionCount exposes without scanning the list.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;


namespace SolbeLia.Cad.Proxies
{
    public class ConfigurationProxyCollection : ObservableCollection<ConfigurationProxy>
    {
        private SelectedItemProxy _item;
        /// <summary>
        /// Starts at zero, and new entries are created unselected, so the count matches the number
        /// of selected members as long as entries arrive through Add or the indexer.
        /// </summary>
        private int _selectionCount = 0;

        public ConfigurationProxyCollection(SelectedItemProxy parentItem)
        {
            _item = parentItem;
        }

        public ConfigurationProxy this[string name]
        {
            // Looking up a missing name adds it, so reading this indexer can change the
            // collection.
            get { return Add(name); }
        }

        public string[] GetNames()
        {
            var l = new List<string>();
            foreach (ConfigurationProxy cp in this) { l.Add(cp.Name); }
            return l.ToArray();
        }

        private ConfigurationProxy GetItemByName(string name)
        {
            foreach (ConfigurationProxy cp in this)
            {
                // A null name matches only an entry whose name is also null.
                if (name == null)
                {
                    if (cp.Name == null) return cp;
                }
                else
                {
                    // Both names are upper-cased before comparing, so "Default" and "DEFAULT" find
                    // the same entry.
                    if ((cp.Name != null) && (cp.Name.ToUpper().Equals(name.ToUpper()))) return cp;
                }
            }
            return null;
        }

        public bool Contains(string Name)
        {
            return (GetItemByName(Name) != null);
        }

        public ConfigurationProxy Add(string Name)
        {
            var item = GetItemByName(Name);
            if (item == null)
            {
                item = new ConfigurationProxy(_item, Name);
                item.PropertyChanged += new PropertyChangedEventHandler(configurationProxy_PropertyChanged);
                base.Add(item);
            }

            return item;
        }

        public void Remove(string Name)
        {
            var item = GetItemByName(Name);
            if (item != null)
            {
                // A selected entry is taken off the count here, because its later IsSelected
                // changes will no longer reach the handler.
                if (item.IsSelected)
                    _selectionCount--;

                item.PropertyChanged -= new PropertyChangedEventHandler(configurationProxy_PropertyChanged);
                base.Remove(item);
            }
        }

        void configurationProxy_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "IsSelected")
            {
                var item = (ConfigurationProxy)sender;
                if (item.IsSelected)
                {
                    _selectionCount++;
                }
                else
                {
                    // This guard keeps the count from going negative when a deselection arrives
                    // for which no selection was counted.
                    if (_selectionCount > 0)
                        _selectionCount--;
                }
            }
        }

        public int SelectionCount { get { return _selectionCount; } }
    }


}

/*
 * Holds one named configuration of a selected item with a selection flag and a common flag. It
 * raises PropertyChanged only when either flag actually changes, so the owning collection and any
 * bindings can track it.
 */
using System;
using System.Windows;
using System.ComponentModel;

namespace SolbeLia.Cad.Proxies
{
    public class ConfigurationProxy : INotifyPropertyChanged
    {
        private SelectedItemProxy _item;
        private string _name;
        private bool _isCommon = false;
        private bool _isSelected = false;

        public ConfigurationProxy(SelectedItemProxy item, string name)
        {
            _item = item;
            _name = name;
        }

        public string Name
        {
            get { return _name; }
        }
        public string DisplayName
        {
            // A null name is shown with a fixed label in place of a configuration name.
            get { return _name ?? "(Model Properties)"; }
        }

        public bool IsCommon
        {
            get { return _isCommon; }
        }
        /// <summary>
        /// Only code in this assembly can set this flag, and it raises an IsCommon change only when
        /// the value differs, so repeated calls with the same value stay silent.
        /// </summary>
        internal void SetIsCommon(bool newValue)
        {
            if (!_isCommon.Equals(newValue))
            {
                _isCommon = newValue;
                OnPropertyChanged(new PropertyChangedEventArgs("IsCommon"));
            }
        }

        public bool IsSelected
        {
            get { return _isSelected; }
            // ConfigurationProxyCollection counts selections from this notification, so it must
            // fire once per real change and never for a same-value write.
            set
            {
                var hasChanged = false;
                if (_isSelected != value) { hasChanged = true; }
                _isSelected = value;
                if (hasChanged && PropertyChanged != null)
                {
                    PropertyChanged(this, new PropertyChangedEventArgs("IsSelected"));
                }
            }
        }



        #region INotifyPropertyChanged Members
        protected void OnPropertyChanged(PropertyChangedEventArgs e)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, e);
        }

        public event PropertyChangedEventHandler PropertyChanged;
        #endregion
    }
}

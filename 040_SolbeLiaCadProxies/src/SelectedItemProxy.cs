/*
 * Presents a group of ISelection objects as one combined selection that WPF can bind to. From
 * whatever is in Selections it derives the configuration list, selection type, behavior and
 * dimension-link flag, and it marks its parameter proxies for refresh. Assigning Selections
 * subscribes to that collection's CollectionChanged. Each selection added or removed is then
 * hooked to or unhooked from ParameterValueChanged, and all derived state is recomputed in a fixed
 * order. Behavior flows both ways: a value recomputed from the selections is written under a guard
 * flag so it is not pushed back, while a value set from outside is copied to every selection.
 */
#region Includes

using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using SolbeLia.Interfaces;
using SolbeLia.Exceptions;
using System.Collections.Specialized;
using System.ComponentModel;

#endregion

namespace SolbeLia.Cad.Proxies
{
    /// <summary>
    /// Also implements ISelection itself, so it can stand in for a single selection. Configuration
    /// reads and parameter-value reads and writes go to its own proxies, while several other
    /// ISelection members throw NotSupportedException.
    /// </summary>
    public class SelectedItemProxy : FrameworkElement, ISelectedItemProxy, ISelection
    {
        #region Variables

        #region Dependency Properties
        /// <summary>
        /// Holds the bitwise OR of every selection's Info.Type, as computed in UpdateSelectionType.
        /// </summary>
        public static readonly DependencyProperty SelectionTypeProperty =
            DependencyProperty.Register("SelectionType", typeof(SelectionType), typeof(SelectedItemProxy));
        public static readonly DependencyProperty SelectionsProperty =
            DependencyProperty.Register("Selections", typeof(SelectionCollection), typeof(SelectedItemProxy));
        /// <summary>
        /// Written only through SetValue in UpdateHasSelectionsProperty, because the CLR wrapper
        /// below has no setter.
        /// </summary>
        public static readonly DependencyProperty HasSelectionsProperty =
            DependencyProperty.Register("HasSelections", typeof(bool), typeof(SelectedItemProxy));
        public static readonly DependencyProperty SelectedConfigurationsProperty =
           DependencyProperty.Register("SelectedConfigurations", typeof(ConfigurationProxyCollection), typeof(SelectedItemProxy));

        public static readonly DependencyProperty BehaviorProperty =
            DependencyProperty.Register("Behavior", typeof(ConfigurationBehavior), typeof(SelectedItemProxy));

        /// <summary>
        /// Defaults to false and becomes true only in the single-selection case described at
        /// UpdateEnableDimensionLink.
        /// </summary>
        public static readonly DependencyProperty EnableDimensionLinkProperty =
            DependencyProperty.Register("EnableDimensionLink", typeof(bool), typeof(SelectedItemProxy), new UIPropertyMetadata(false));
        #endregion

        private ConfigurationProxyCollection _configurations;
        private ParameterProxyCollection _parameters;
        /// <summary>
        /// Mirrors which selections currently have ParameterValueChangedHandler hooked. Entries are
        /// added in AttachEventHandlersTo and removed in DetachEventHandlersFrom, and the Reset
        /// branch relies on this list.
        /// </summary>
        private List<ISelection> _attachedSelections = new List<ISelection>();

        /// <summary>
        /// True only while UpdateBehavior writes Behavior, so OnPropertyChanged can tell a
        /// recomputed value from one set by a caller.
        /// </summary>
        private bool _pullingBehaviorFromSelections = false;

        #endregion

        #region Constructor

        /// <summary>
        /// Default Constructor
        /// </summary>
        public SelectedItemProxy() : base()
        {
            // Both proxy collections are created once, here, and receive this object. Because the
            // fields are not reassigned afterwards, the Configurations and Parameters getters
            // return the same instances for the object's whole life.
            _parameters = new ParameterProxyCollection(this);
            _configurations = new ConfigurationProxyCollection(this);
        }

        #endregion

        #region Properties

        public ParameterDefinitionManager ParameterDefinitions { get; set; }

        public ConfigurationProxyCollection Configurations
        {
            get
            {
                return _configurations;
            }
        }

        /// <summary>
        /// Builds a fresh collection on every read, holding a new ConfigurationInfo for each
        /// configuration proxy whose IsSelected is true.
        /// </summary>
        ConfigurationInfoCollection ISelectedItemProxy.Configurations
        {
            get
            {
                ConfigurationInfoCollection list = new ConfigurationInfoCollection();

                foreach (ConfigurationProxy configurationProxy in _configurations.ToList())
                {
                    if (configurationProxy.IsSelected) list.Add(new ConfigurationInfo(configurationProxy.Name));
                }
                return list;
            }
        }

        public ParameterProxyCollection Parameters
        {
            get
            {
                return _parameters;
            }
        }

        public SelectionType SelectionType
        {
            get
            {
                return (SelectionType)GetValue(SelectionTypeProperty);
            }
            set
            {
                SetValue(SelectionTypeProperty, value);
            }
        }

        public SelectionCollection Selections
        {
            get
            {
                return (SelectionCollection)GetValue(SelectionsProperty);
            }
            set
            {
                SetValue(SelectionsProperty, value);
            }
        }

        public bool HasSelections
        {
            get { return (bool)GetValue(HasSelectionsProperty); }
        }

        public ConfigurationProxyCollection SelectedConfigurations
        {
            get { return (ConfigurationProxyCollection)GetValue(SelectedConfigurationsProperty); }
            set { SetValue(SelectedConfigurationsProperty, value); }
        }
        
        SelectionCollection ISelectedItemProxy.Selections
        {
            get { return Selections; }
            set { Selections = value; }
        }
        ConfigurationBehavior ISelectedItemProxy.Behavior
        {
            get
            {
                return Behavior;
            }
            set
            {
                Behavior = value;
            }
        }

        ConfigurationBehavior ISelection.Behavior
        {
            get
            {
                return Behavior;
            }
            set
            {
                Behavior = value;
            }
        }

        /// <summary>
        /// Private store shared by both explicit Behavior implementations. Writing it goes through
        /// SetValue, so OnPropertyChanged sees every change.
        /// </summary>
        private ConfigurationBehavior Behavior
        {
            get { return (ConfigurationBehavior)GetValue(BehaviorProperty); }
            set { SetValue(BehaviorProperty, value); }
        }

        public bool EnableDimensionLink
        {
            get { return (bool)GetValue(EnableDimensionLinkProperty); }
            set { SetValue(EnableDimensionLinkProperty, value); }
        }
        #endregion

        #region Protected Methods

        /// <summary>
        /// Refreshes at most one parameter proxy, found by a "name@feature" key. For example,
        /// parameter D1 on feature Sketch1 gives the key "D1@Sketch1". The proxy is marked only
        /// when the change carries no configuration, or when its configuration exists here and is
        /// selected.
        /// </summary>
        protected void ParameterValueChangedHandler(object Sender, ParameterValueChangedEventArgs e)
        {
            var parameter = e.Parameter.Info;
            var configuration = e.Parameter.Configuration;

            string key = string.Format("{0}@{1}", parameter.Name, parameter.Feature.Name);
            ParameterProxy showParameter = _parameters[key];


            // A null configuration is treated as a change that applies to every configuration, so
            // the proxy is marked without any configuration check.
            if (configuration != null)
            {
                if (!Configurations.Contains(configuration.Name)) return;

                ConfigurationProxy showConfiguration = Configurations[configuration.Name];

                if (!showConfiguration.IsSelected) return;
            }

            showParameter.NeedsUpdate = true;
        }
        /// <summary>
        /// Keeps the hooked selections in step with the collection's edits. Move has no case, so
        /// for a Move only HasSelections is recomputed.
        /// </summary>
        protected void DataSourceListChangedHandler(object Sender, NotifyCollectionChangedEventArgs e)
        {
            ISelection selection;
            switch (e.Action)
            {
                case NotifyCollectionChangedAction.Add:
                    {
                        // Move keeps the same items, so it attaches and detaches nothing.
                        foreach (object item in e.NewItems)
                        {
                            selection = (ISelection)item;
                            OnSelectionAdded(selection);
                        }
                    }
                    break;
                case NotifyCollectionChangedAction.Remove:
                    {
                        foreach (object item in e.OldItems)
                        {
                            selection = (ISelection)item;
                            OnSelectionRemoved(selection);
                        }
                    }
                    break;
                case NotifyCollectionChangedAction.Replace:
                    {
                        foreach (object item in e.OldItems) OnSelectionRemoved((ISelection)item);
                        foreach (object item in e.NewItems) OnSelectionAdded((ISelection)item);
                    }
                    break;
                case NotifyCollectionChangedAction.Reset:
                    {
                        // Reset names no old items, so every selection attached so far is detached
                        // and the list as it is now is attached again.
                        foreach (ISelection item in _attachedSelections.ToList()) OnSelectionRemoved(item);
                        foreach (ISelection item in Selections.ToList()) OnSelectionAdded(item);
                    }
                    break;
            }

            // Runs after every action, including a Move or an action with no matching case.
            UpdateHasSelectionsProperty();
        }

        /// <summary>
        /// The argument is used only for hooking. Each Update step that follows recomputes from the
        /// whole Selections list, so adding n items one by one recomputes n times. Configurations
        /// are rebuilt before the parameters are flagged.
        /// </summary>
        protected void OnSelectionAdded(ISelection selection)
        {
            AttachEventHandlersTo(selection);
            UpdateAvailableConfigurations();
            UpdateSelectionType();
            UpdateBehavior();
            UpdateEnableDimensionLink();
            SetNeedsUpdateFlag();
        }

        protected void OnSelectionRemoved(ISelection selection)
        {
            DetachEventHandlersFrom(selection);
            UpdateAvailableConfigurations();
            UpdateSelectionType();
            UpdateBehavior();
            UpdateEnableDimensionLink();
            SetNeedsUpdateFlag();
        }

        /// <summary>
        /// WPF calls this after the new value is stored. When Selections is swapped, the old list's
        /// items are unhooked while Selections already returns the new list, so every recomputation
        /// in between already sees the new contents.
        /// </summary>
        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {
            if (e.Property.Equals(SelectionsProperty))
            {
                if (e.OldValue != null)
                {
                    DetachEventHandlersFrom((SelectionCollection)e.OldValue);
                }
                if (e.NewValue != null)
                {
                    AttachEventHandlersTo((SelectionCollection)e.NewValue);
                }

                UpdateHasSelectionsProperty();
            }
            else
            {
                if (e.Property.Equals(BehaviorProperty))
                {
                    // Only an outside write reaches this branch. It copies the new behavior into
                    // every selection and then flags all parameters, while a write from
                    // UpdateBehavior is left alone so the value does not loop back into the
                    // selections.
                    if (!_pullingBehaviorFromSelections)
                    {
                        ConfigurationBehavior newBehavior = (ConfigurationBehavior)e.NewValue;
                        foreach (ISelection selection in Selections.ToList())
                        {
                            selection.Behavior = newBehavior;
                        }

                        SetNeedsUpdateFlag();
                    }
                }
            }

            base.OnPropertyChanged(e);
        }

        /// <summary>
        /// Subscribes before replaying the existing items, so each item is hooked exactly once and
        /// later edits arrive through DataSourceListChangedHandler.
        /// </summary>
        private void AttachEventHandlersTo(SelectionCollection List)
        {
            List.CollectionChanged += DataSourceListChangedHandler;

            foreach (ISelection selection in List)
            {
                OnSelectionAdded(selection);
            }
        }

        /// <summary>
        /// Unsubscribes first, then replays each item as a removal to unhook it.
        /// </summary>
        private void DetachEventHandlersFrom(SelectionCollection List)
        {
            List.CollectionChanged -= DataSourceListChangedHandler;

            foreach (ISelection selection in List)
            {
                OnSelectionRemoved(selection);
            }
        }

        private void AttachEventHandlersTo(ISelection selection)
        {
            selection.ParameterValueChanged += ParameterValueChangedHandler;
            _attachedSelections.Add(selection);
        }

        private void DetachEventHandlersFrom(ISelection selection)
        {
            selection.ParameterValueChanged -= ParameterValueChangedHandler;
            _attachedSelections.Remove(selection);
        }

        /// <summary>
        /// HasSelections is true only for a non-null list with at least one item; both null and
        /// empty give false.
        /// </summary>
        private void UpdateHasSelectionsProperty()
        {
            bool hasSelections = false;
            if (Selections != null)
            {
                if (Selections.Count > 0) hasSelections = true;
            }

            SetValue(HasSelectionsProperty, hasSelections);
        }

        /// <summary>
        /// Rebuilds the configuration proxies from the selections. For example, take selection A
        /// with {Default, Long} referencing Long, and selection B with {Default, Short} referencing
        /// Default. The union is {Default, Long, Short} and the common set is {Default}. Long and
        /// Default end up selected, and any old names outside the union are removed.
        /// </summary>
        private void UpdateAvailableConfigurations()
        {
            try
            {
                // Copied into a list before anything is added, so the later Except compares
                // against the names that existed before this update.
                List<string> oldConfigurations = new List<string>(Configurations.GetNames());
                IEnumerable<string> newConfigurations = new List<string>();
                IEnumerable<string> commonConfigurations = new List<string>();
                List<string> referencedConfigurations = new List<string>();

                foreach (ISelection selection in (Selections ?? new SelectionCollection()).ToList())
                {
                    string[] configurations = selection.Configurations.Cast<IConfigurationInfo>().Select(c => c.Name).ToArray();
                    // The first selection seeds the intersection, and each later selection narrows
                    // it.
                    bool isFirstSelection = Selections.IndexOf(selection) == 0;

                    // Union is deferred and drops duplicates. The chain is evaluated only when the
                    // add and remove loops enumerate it.
                    newConfigurations = newConfigurations.Union(configurations);

                    string referencedConfiguration = selection.Info.ReferencedConfiguration;

                    if (!referencedConfigurations.Contains(referencedConfiguration)) referencedConfigurations.Add(referencedConfiguration);

                    if (isFirstSelection)
                    {
                        commonConfigurations = configurations;
                    }
                    else
                    {
                        commonConfigurations = commonConfigurations.Intersect(configurations);
                    }
                }

                // Also deferred, but its inputs are the fixed copy and the selections' arrays, so
                // the adds below do not change which names it yields.
                IEnumerable<string> removedConfigurations = oldConfigurations.Except(newConfigurations);

                //add new configurations
                foreach (string newConfiguration in newConfigurations)
                {
                    string configurationName = newConfiguration;

                    // Existing proxies keep their state. Only a name not yet present gets a new
                    // proxy and a PropertyChanged subscription, which the removal loop below
                    // undoes.
                    if (!Configurations.Contains(configurationName))
                    {
                        ConfigurationProxy configurationProxy = Configurations.Add(configurationName);
                        configurationProxy.PropertyChanged += configurationProxy_PropertyChanged;
                    }
                }

                //remove old configurations
                foreach (string removedConfiguration in removedConfigurations)
                {
                    string configurationName = removedConfiguration;

                    if (configurationName != null)
                    {
                        ConfigurationProxy configurationProxy = Configurations[configurationName];
                        configurationProxy.PropertyChanged -= configurationProxy_PropertyChanged;

                        Configurations.Remove(configurationName);
                    }
                }

                //update selected status
                foreach (ConfigurationProxy configurationProxy in Configurations.ToList())
                {
                    //update common status
                    if (commonConfigurations.Contains(configurationProxy.Name))
                    {
                        configurationProxy.SetIsCommon(true);
                    }
                    else
                    {
                        configurationProxy.SetIsCommon(false);
                    }

                    //update isselected status
                    if (referencedConfigurations.Contains(configurationProxy.Name))
                    {
                        // IsSelected is reset from the selections' referenced configurations on
                        // every recompute. Any choice made through the proxies since the last
                        // recompute is replaced.
                        configurationProxy.IsSelected = true;
                    }
                    else
                    {
                        configurationProxy.IsSelected = false;
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
            }
        }

        /// <summary>
        /// Selecting a configuration always flags the parameters. Deselecting flags them only when
        /// no configuration is left selected. For example, with three selected, deselecting one
        /// flags nothing, but deselecting the last one does.
        /// </summary>
        private void configurationProxy_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "IsSelected")
            {
                ConfigurationProxy configurationProxy = (ConfigurationProxy)sender;

                if (configurationProxy.IsSelected)
                {
                    SetNeedsUpdateFlag();
                }
                else
                {
                    if (_configurations.SelectionCount == 0)
                    {
                        SetNeedsUpdateFlag();
                    }
                }
            }
        }

        /// <summary>
        /// Marks every parameter proxy as stale, writing only to those not already marked.
        /// </summary>
        protected void SetNeedsUpdateFlag()
        {
            try
            {
                foreach (ParameterProxy parameterProxy in _parameters.ToList())
                {
                    if (!parameterProxy.NeedsUpdate) parameterProxy.NeedsUpdate = true;
                }
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
            }
        }

        /// <summary>
        /// Starts at Unknown and ORs in each selection's Info.Type, so a null or empty Selections
        /// leaves the type at Unknown.
        /// </summary>
        protected void UpdateSelectionType()
        {
            try
            {
                SelectionType type = SelectionType.Unknown;
                foreach (ISelection selection in (Selections ?? new SelectionCollection()).ToList())
                {
                    SelectionType selectionType = selection.Info.Type;
                    type |= selectionType;


                }
                SelectionType = type;
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
            }
        }

        /// <summary>
        /// Finds the behavior the selections share. A selection whose behavior is Unspecified does
        /// not block agreement when it comes first: for [Unspecified, X] the result is X. The first
        /// real mismatch stops the loop and yields Unspecified.
        /// </summary>
        protected void UpdateBehavior()
        {
            try
            {
                // Raised before the write below, and cleared in finally, so even a failed update
                // cannot leave outside writes ignored.
                _pullingBehaviorFromSelections = true;
                ConfigurationBehavior newBehavior = ConfigurationBehavior.Unspecified;
                foreach (ISelection selection in (Selections ?? new SelectionCollection()).ToList())
                {
                    ConfigurationBehavior selectionBehavior = selection.Behavior;
                    if (newBehavior == ConfigurationBehavior.Unspecified)
                    {
                        newBehavior = selectionBehavior;
                    }
                    else if (newBehavior != selectionBehavior)
                    {
                        newBehavior = ConfigurationBehavior.Unspecified;
                        break;
                    }
                }
                ((ISelectedItemProxy)this).Behavior = newBehavior;
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                _pullingBehaviorFromSelections = false;
            }
        }

        /// <summary>
        /// Enabled only when exactly one selection exists and its Info.ComponentFileName is null or
        /// empty; two selections give false.
        /// </summary>
        private void UpdateEnableDimensionLink()
        {
            bool enable = false;
            if (Selections != null && Selections.Count == 1)
            {
                if (String.IsNullOrEmpty(Selections[0].Info.ComponentFileName)) enable = true;
            }

            EnableDimensionLink = enable;
        }

        #endregion

        #region Interface Implementation

        #region ISelection

        #region Methods

        /// <summary>
        /// A linear scan over all configuration proxies, using string.Equals, which is ordinal and
        /// case-sensitive, so "default" does not match "Default".
        /// </summary>
        bool ISelection.ConfigurationExists(string configurationName)
        {
            foreach (ConfigurationProxy configurationProxy in Configurations.ToList())
            {
                if (configurationProxy.Name.Equals(configurationName)) return true;
            }

            return false;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Uses the same selected-only filter as ISelectedItemProxy.Configurations, but returns an
        /// array.
        /// </summary>
        IConfigurationInfo[] ISelection.Configurations
        {
            get
            {
                ConfigurationInfoCollection list = new ConfigurationInfoCollection();

                foreach (ConfigurationProxy configurationProxy in Configurations.ToList())
                {
                    if (configurationProxy.IsSelected) list.Add(new ConfigurationInfo(configurationProxy.Name));
                }
                return list.ToArray();
            }
        }

        IFeatureInfo[] ISelection.Features
        {
            get { throw new NotSupportedException(); }
        }

        /// <summary>
        /// Starts from ParameterValue.Empty and copies the proxy's current Value and Expression
        /// into it; other fields keep their Empty values.
        /// </summary>
        ParameterValue ISelection.get_ParameterValue(string parameterPath)
        {
            ParameterProxy parameterProxy = Parameters[parameterPath];
            ParameterValue parameterValue = ParameterValue.Empty;
            parameterValue.EvaluatedValue = parameterProxy.Value;
            parameterValue.Expression = parameterProxy.Expression;

            return parameterValue;
        }

        ParameterValue ISelection.get_ParameterValue(string parameterPath, string configurationName)
        {
            throw new NotSupportedException();
        }

        public bool ParameterExists(string parameterName)
        {
            throw new NotSupportedException();
        }

        #endregion

        /// <summary>
        /// Returns the name of the first selected configuration proxy, or an empty string when none
        /// is selected.
        /// </summary>
        private string ReferencedConfiguration
        {
            get
            {
                IEnumerable<ConfigurationProxy> configurations = Configurations.Cast<ConfigurationProxy>().Where(c => c.IsSelected);

                if (configurations.Count() > 0)
                {
                    return configurations.First().Name;
                }
                else
                {
                    return string.Empty;
                }
            }
        }
        #endregion

        #region ISelection Implementation

        #region Methods
        /// <summary>
        /// The configuration name is ignored, so the value is applied through the two-argument
        /// overload whichever configuration is named.
        /// </summary>
        void ISelection.set_ParameterValue(string parameterPath, string configurationName, ParameterValue newValue)
        {
            ((ISelection)this).set_ParameterValue(parameterPath, newValue);
        }

        /// <summary>
        /// Looks the proxy up by path and writes the evaluated value before the expression.
        /// </summary>
        void ISelection.set_ParameterValue(string parameterPath, ParameterValue newValue)
        {
            ParameterProxy parameterProxy = Parameters[parameterPath];

            //apply value
            parameterProxy.Value = newValue.EvaluatedValue;
            parameterProxy.Expression = newValue.Expression;
        }
        #endregion


        ISelectionInfo ISelection.Info
        {
            get { throw new NotSupportedException(); }
        }

        bool ISelection.ParameterExists(string parameterPath)
        {
            throw new NotSupportedException();
        }


        event EventHandler<ParameterValueChangedEventArgs> ISelection.ParameterValueChanged
        {
            add { throw new NotSupportedException(); }
            remove { throw new NotSupportedException(); }
        }

        /// <summary>
        /// Holds the handlers of the public ParameterValueChanged event. The explicit ISelection
        /// event of the same name is a separate member whose accessors throw.
        /// </summary>
        private event EventHandler<ParameterValueChangedEventArgs> ParameterValueChangedEvent;

        public event EventHandler<ParameterValueChangedEventArgs> ParameterValueChanged
        {
            add
            {
                ParameterValueChangedEvent += value;
            }
            remove
            {
                ParameterValueChangedEvent -= value;
            }
        }

        IParameter ISelection.this[string parameterPath, string configurationName]
        {
            get { throw new NotSupportedException(); }
        }

        IParameter ISelection.this[string parameterPath]
        {
            get { throw new NotSupportedException(); }
        }

        IConfigurationInfo ISelection.ReferencedConfiguration
        {
            get { throw new NotSupportedException(); }
        }

        string ISelection.ReferencedConfigurationName
        {
            get { throw new NotSupportedException(); }
        }

        #endregion
        #endregion
    }
}

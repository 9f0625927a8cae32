/*
 * Presents one parameter, identified by its path, as a bindable object across all selections of
 * the owning SelectedItemProxy. Reading Value or Expression lazily pulls values from every
 * selection and its selected configurations and reduces them to one shared value, flagging
 * disagreement through IsContradictory. Writing either property builds the cached ParameterValue
 * and pushes it back to every selection. NeedsUpdate marks the cache stale and raises a Value
 * change so bindings read it again. While a write is in progress, _valueIsBeingSet stops reads
 * from pulling and stops nested writes from running.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows;
using System.ComponentModel;
using SolbeLia.Exceptions;
using SolbeLia.Interfaces;
using SolbeLia.Data;

namespace SolbeLia.Cad.Proxies
{
    public class ParameterProxy : DependencyObject, INotifyPropertyChanged, IParameter
    {
        #region Static Members
        /// <summary>
        /// These status flags are dependency properties so WPF bindings can observe them; pull and
        /// push write them, and the bool ones default to false.
        /// </summary>
        public static DependencyProperty IsConfigurationSpecificProperty =
            DependencyProperty.Register("IsConfigurationSpecific", typeof(bool), typeof(ParameterProxy));

        public static DependencyProperty IsContradictoryProperty =
            DependencyProperty.Register("IsContradictory", typeof(bool), typeof(ParameterProxy));

        public static DependencyProperty IsInvalidInThisContextProperty =
            DependencyProperty.Register("IsInvalidInThisContext", typeof(bool), typeof(ParameterProxy));

        public static DependencyProperty ErrorDescriptionProperty =
            DependencyProperty.Register("ErrorDescription", typeof(string), typeof(ParameterProxy));
        #endregion
        private ParameterDefinition _definition;
        private string _path;
        private ParameterValue _value;
        private SelectedItemProxy _selectedItemProxy;
        /// <summary>
        /// Starts true so the first read of Value or Expression pulls from the data sources.
        /// </summary>
        private bool _needsUpdate = true;
        /// <summary>
        /// True only inside the Value and Expression setters; while it is set, the getters return
        /// the cache and further setter calls return at once.
        /// </summary>
        private bool _valueIsBeingSet = false;

        public ParameterProxy(SelectedItemProxy selectedItemProxy, string path)
        {
            _selectedItemProxy = selectedItemProxy;
            _path = path;
            // The Value setter allows for this definition being null, in which case it falls back
            // to the first column of a row view.
            _definition = _selectedItemProxy.ParameterDefinitions[path];
        }

        public string Path
        {
            get { return _path; }
        }

        public bool NeedsUpdate
        {
            get { return _needsUpdate; }
            set
            {
                _needsUpdate = value;
                // Setting true marks the cache stale and raises a Value change through Update, so
                // bound readers call the getter again and trigger a fresh pull.
                if (_needsUpdate)
                {
                    Update();
                }

                OnPropertyChanged(new PropertyChangedEventArgs("NeedsUpdate"));
            }
        }

        public bool IsConfigurationSpecific
        {
            get { return (bool)GetValue(IsConfigurationSpecificProperty); }
            set { SetValue(IsConfigurationSpecificProperty, value); }
        }

        public bool IsContradictory
        {
            get { return (bool)GetValue(IsContradictoryProperty); }
            set { SetValue(IsContradictoryProperty, value); }
        }

        public bool IsInvalidInThisContext
        {
            get { return (bool)GetValue(IsInvalidInThisContextProperty); }
            set { SetValue(IsInvalidInThisContextProperty, value); }
        }

        public string ErrorDescription
        {
            get { return (string)GetValue(ErrorDescriptionProperty); }
            set { SetValue(ErrorDescriptionProperty, value); }
        }

        internal void SetIsContradictory(bool newValue)
        {
            this.IsContradictory = newValue;
        }

        /// <summary>
        /// Compares with Equals so writing the same value raises no notification; a null current
        /// value always counts as changed.
        /// </summary>
        internal void SetValue(object newValue)
        {
            if ((_value.EvaluatedValue == null) || (!_value.EvaluatedValue.Equals(newValue)))
            {
                _value.EvaluatedValue = newValue;
                OnPropertyChanged(new PropertyChangedEventArgs("Value"));
            }
        }

        /// <summary>
        /// Uses the same change test as SetValue, applied to the expression string.
        /// </summary>
        internal void SetExpression(string newExpression)
        {
            if ((_value.Expression == null) || (!_value.Expression.Equals(newExpression)))
            {
                _value.Expression = newExpression;
                OnPropertyChanged(new PropertyChangedEventArgs("Expression"));
            }
        }

        internal void PushDataToDataSources(ParameterValue newValue)
        {
            // Nothing is written and no flag changes when the owner has no selection list.
            var selections = _selectedItemProxy.Selections;
            if (selections != null)
            {
                foreach (ISelection sel in selections)
                {
                    var behavior = sel.Behavior;
                    var IsConfigurationValueSet = false;
                    // A configuration-specific selection gets the value once for each selected
                    // configuration it contains, and configurations it lacks are skipped.
                    if (behavior == ConfigurationBehavior.ConfigurationSpecific)
                    {
                        foreach (ConfigurationProxy cp in _selectedItemProxy.Configurations)
                        {
                            if (cp.IsSelected)
                            {
                                if (sel.ConfigurationExists(cp.Name))
                                {
                                    sel.set_ParameterValue(this.Path, cp.Name, newValue);
                                    IsConfigurationValueSet = true;
                                }
                            }
                        }
                    }

                    // Falls back to a single write when no configuration write happened, either
                    // because the selection is not configuration-specific or because none of the
                    // selected configurations exists in it.
                    if (!IsConfigurationValueSet)
                    {
                        // For this one path only, a selection with a referenced configuration name
                        // gets the value under that configuration instead of through the general
                        // overload.
                        if ((this.Path.Equals("Material@ObveVikMaterialData")) && (!string.IsNullOrEmpty(sel.ReferencedConfigurationName)))
                        {
                            sel.set_ParameterValue(this.Path, sel.ReferencedConfigurationName, newValue);
                            IsConfigurationValueSet = true;
                        }
                        else sel.set_ParameterValue(this.Path, newValue);
                    }

                    // Reassigned for each selection, so after the loop it reflects the last
                    // selection processed.
                    IsConfigurationSpecific = IsConfigurationValueSet;
                }
                // Every selection has just received the same value, so they can no longer
                // disagree.
                IsContradictory = false;
            }
        }

        internal ParameterValue PullDataFromDataSources()
        {
            // This is returned unchanged when there are no selections, when the values disagree,
            // or when reading fails.
            var result = ParameterValue.Empty;
            var selections = _selectedItemProxy.Selections;
            if (selections != null)
            {
                if (selections.Count > 0)
                {
                    var pvs = new List<ParameterValue>();
                    // Flags are reset before reading because GetParameterValues only ever sets
                    // IsConfigurationSpecific to true.
                    IsConfigurationSpecific = false;
                    IsInvalidInThisContext = false;
                    ErrorDescription = string.Empty;
                    try
                    {
                        foreach (ISelection sel in selections)
                        {
                            pvs.AddRange(GetParameterValues(sel));
                        }
                        // Agreement follows ParameterValue equality: two selections giving 5 and 5
                        // yield one distinct value, which becomes the result, while 5 and 7 yield
                        // two, so IsContradictory is set and Empty is returned; getting no values
                        // at all also counts as contradictory.
                        var distinctValues = pvs.Distinct();
                        if (distinctValues.Count() == 1)
                        {
                            IsContradictory = false;
                            result = distinctValues.First();
                        }
                        else { IsContradictory = true; }
                    }
                    catch (SolbeLia.Exceptions.DataAdapterException)
                    {
                        // Adapter failures only set IsInvalidInThisContext, while any other
                        // exception's message goes to ErrorDescription; in both cases Empty is
                        // returned.
                        IsInvalidInThisContext = true;
                    }
                    catch (Exception ex)
                    {
                       ErrorDescription = ex.Message;
                    }
                }
            }

            return result;
        }

        private IEnumerable<ParameterValue> GetParameterValues(ISelection selection)
        {
            var result = new List<ParameterValue>();
            var behavior = selection.Behavior;
            // The filter is lazy, so Count and the loop each enumerate it again and read the
            // current IsSelected flags.
            var configurationProxies = _selectedItemProxy.Configurations.Where(c => c.IsSelected);
            // Without any selected configuration, even a configuration-specific selection is read
            // once, through its referenced configuration.
            if (behavior == ConfigurationBehavior.ConfigurationSpecific && configurationProxies.Count() > 0)
            {
                foreach (ConfigurationProxy cp in configurationProxies)
                {
                    // Selected configurations missing from this selection add no value, so a
                    // selection that lacks all of them contributes nothing.
                    if (selection.ConfigurationExists(cp.Name))
                    {
                        var p = selection[this.Path, cp.Name];
                        // Any value read with a non-null Configuration marks the parameter as
                        // configuration-specific.
                        if (p.Configuration != null) IsConfigurationSpecific = true;
                        result.Add(p.Value);
                    }
                }
            }
            else
            {
                var p = selection[this.Path, selection.ReferencedConfigurationName];
                if (p.Configuration != null) IsConfigurationSpecific = true;
                result.Add(p.Value);
            }
            return result;
        }

        public object Value
        {
            get
            {
                // The getter pulls only when the cache is stale and no setter is running, so a
                // read during a write returns the value being set rather than the old one from the
                // sources; clearing NeedsUpdate afterwards raises only a NeedsUpdate change.
                if (NeedsUpdate & !_valueIsBeingSet)
                {
                    _value = PullDataFromDataSources();
                    NeedsUpdate = false;
                }
                return _value.EvaluatedValue;
            }
            set
            {
                // Nested writes are dropped, for instance one made from a handler of the Value
                // change that SetValue raises below.
                if (_valueIsBeingSet) return;
                _valueIsBeingSet = true;
                try
                {
                    try
                    {
                        // Raises the Value change before the type-specific fields below are filled
                        // in.
                        SetValue(value);

                        if(value!=null)
                        {
                            // The types must match exactly, so values of derived types take the
                            // ToString branch.
                            if (value.GetType().Equals(typeof(DataRowView)))
                        { 
                            var drv = (DataRowView)value;
                            string expr;
                            if (_definition != null)
                            {
                                // The expression is the row's column named by the definition, or
                                // its first column when there is no definition; that string also
                                // becomes the evaluated value, and the row view is kept as raw
                                // data.
                                expr = drv[_definition.DataColumnName].ToString();
                            }
                            else
                            {
                                expr = drv[0].ToString();
                            }
                            SetExpression(expr);
                            _value.EvaluatedValue = expr;
                            _value.RawData = value;
                        }
                        else if (value.GetType().Equals(typeof(HierarchicalDataItem)))
                        {
                            // Name becomes the evaluated value and Value becomes the expression;
                            // both are assigned directly, so no Expression change is raised.
                            var hdi = (HierarchicalDataItem)value;
                            _value.EvaluatedValue = hdi.Name;
                            _value.Expression = (string)hdi.Value;
                            _value.RawData = hdi.Row;
                        }
                        else 
                        {
                            // Any other value is stored as its ToString text for both expression
                            // and evaluated value, with no raw data.
                            SetExpression(value.ToString());
                            _value.EvaluatedValue = value.ToString();
                            _value.RawData = null;
                        }
                        }
                        else
                        {
                            // Null clears the expression to an empty string, and SetValue has
                            // already set the evaluated value to null.
                            SetExpression(string.Empty);
                        }

                        // The value is pushed first and NeedsUpdate cleared after, so the next
                        // read does not pull back what was just written.
                        PushDataToDataSources(_value);
                        NeedsUpdate = false;
                    }
                    catch (Exception)
                    {
                        throw;
                    }
                }
                finally
                {
                    // Cleared in finally so that a failed push does not leave later writes
                    // silently ignored.
                    _valueIsBeingSet = false;
                }
            }
        }

        public string Expression
        {
            get
            {
                if (NeedsUpdate & !_valueIsBeingSet)
                {
                    _value = PullDataFromDataSources();
                    NeedsUpdate = false;
                }
                return _value.Expression;
            }
            set
            {
                if (_valueIsBeingSet) return;
                _valueIsBeingSet = true;
                try
                {
                    try
                    {
                        // Only the expression changes here; the pushed ParameterValue keeps its
                        // current evaluated value and raw data.
                        SetExpression(value);
                        PushDataToDataSources(_value);
                        NeedsUpdate = false;
                    }
                    catch (Exception)
                    {
                        throw;
                    }
                }
                finally
                {
                    _valueIsBeingSet = false;
                }
                _value.Expression = value;
            }
        }

        private void Update()
        {
            // Raising Value makes bindings read again, and the getter then pulls because
            // NeedsUpdate is already true.
            OnPropertyChanged(new PropertyChangedEventArgs("Value"));
        }

        public SelectedItemProxy SelectedItem
        {
            get { return _selectedItemProxy; }
        }


        #region INotifyPropertyChanged Members
        protected void OnPropertyChanged(PropertyChangedEventArgs e)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, e);
        }

        public event PropertyChangedEventHandler PropertyChanged;
        #endregion

        IConfigurationInfo IParameter.Configuration
        {
            // Configuration and Info are not available through the interface and throw
            // NotSupportedException.
            get { throw new NotSupportedException(); }
        }

        IParameterInfo IParameter.Info
        {
            get { throw new NotSupportedException(); }
        }

        ParameterValue IParameter.Value
        {
            get
            {
                // Returns the cache as it is, without pulling, even while NeedsUpdate is true.
                return _value;
            }
            set
            {
                // Value is written first and Expression second, so the given expression replaces
                // the one Value derived: EvaluatedValue 10 with Expression "=A*2" first stores
                // expression "10", then "=A*2", pushing to the sources after each step.
                this.Value = value.EvaluatedValue;
                this.Expression = value.Expression;
            }
        }
    }
}

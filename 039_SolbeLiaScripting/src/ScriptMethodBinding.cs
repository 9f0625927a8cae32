/*
 * Connects a WPF event to a method on a script host and, depending on the mode, returns the result
 * or writes it into the selected items. ScriptMethodBinding handles the event, copies its method
 * name, parameter, selection proxy, parameter path and mode into a new ScriptInvoker, and runs it.
 * In Background mode the invoker calls the host once and returns the value. In ForAllSelections it
 * also calls the host once, then stores that same result into every selection. In ForEachSelection
 * it calls the host once per distinct item, or once per item and configuration pair.
 */
using SolbeLia.Interfaces;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Windows;

namespace SolbeLia.Scripting
{
    /// <summary>
    /// Holds an object in a dependency property so that it can be the target of a WPF binding.
    /// </summary>
    public class ScriptMethodBindingHelper : FrameworkContentElement
    {
        public ScriptMethodBindingHelper()
        {

        }

        public static readonly DependencyProperty ImplementationProperty = DependencyProperty.Register(nameof(Implementation),
                                                                                                       typeof(object),
                                                                                                       typeof(ScriptMethodBindingHelper));

        public object Implementation
        {
            get { return GetValue(ImplementationProperty); }
            set { SetValue(ImplementationProperty, value); }
        }
    }

    public class ScriptMethodBinding : Wpf.EventMethodBinding
    {
        public ScriptMethodBinding()
        {

        }

        public ScriptInvocationMode Mode { get; set; }
        public string ParameterPath { get; set; }
        public ISelectedItemProxy SelectedItemProxy
        {
            get { return (ISelectedItemProxy)GetValue(SelectedItemProxyProperty); }
            set { SetValue(SelectedItemProxyProperty, value); }
        }

        /// <summary>
        /// SelectedItemProxy is a dependency property so it can be bound, whereas Mode and
        /// ParameterPath are plain properties that can only be set directly. The null callback
        /// means changes to the value trigger no handling.
        /// </summary>
        public static readonly DependencyProperty SelectedItemProxyProperty = DependencyProperty.Register(nameof(SelectedItemProxy),
                                                                                                          typeof(ISelectedItemProxy),
                                                                                                          typeof(ScriptMethodBinding),
                                                                                                          new FrameworkPropertyMetadata((PropertyChangedCallback)null));

        /// <summary>
        /// Returns silently if TargetObject or SelectedItemProxy is null, even in Background mode,
        /// which needs no selections. The value returned by InvokeScript is discarded here, so a
        /// Background result reaches no one through this path.
        /// </summary>
        protected override void HandleEvent(object sender, RoutedEventArgs e)
        {
            if (TargetObject == null) return;
            if (SelectedItemProxy == null) return;
            ScriptInvoker invocation = new ScriptInvoker();
            invocation.MethodName = MethodName;
            // The casts here and below throw InvalidCastException unless Parameter is a string or
            // null and TargetObject implements IScriptHostImplementation.
            invocation.Parameter = (string)Parameter;
            invocation.SelectedItemProxy = SelectedItemProxy;
            invocation.Implementation = (IScriptHostImplementation)TargetObject;
            invocation.ParameterPath = ParameterPath;
            invocation.Mode = Mode;
            invocation.InvokeScript();
        }
    }

    public enum ScriptInvocationMode
    {
        Background,
        ForAllSelections,
        ForEachSelection
    }

    public class ScriptInvoker
    {
        public ScriptInvocationMode Mode { get; set; }
        public ISelectedItemProxy SelectedItemProxy { get; set; }
        public string ParameterPath { get; set; }
        public string MethodName { get; set; }
        public string Parameter { get; set; }
        public IScriptHostImplementation Implementation { get; set; }

        /// <summary>
        /// Only Background mode assigns value; the other two modes write into selections and return
        /// ParameterValue.Empty. A ScriptInvocationException is traced with the method name and
        /// then rethrown, while any other exception passes through without being logged. A Mode
        /// outside the three cases does nothing.
        /// </summary>
        public ParameterValue InvokeScript()
        {
            ParameterValue value = ParameterValue.Empty;

            try
            {
                switch (Mode)
                {
                    case ScriptInvocationMode.Background:
                        value = DoInvoke();
                        break;

                    case ScriptInvocationMode.ForEachSelection:
                        InvokeScriptForEachSelection();
                        break;

                    case ScriptInvocationMode.ForAllSelections:
                        InvokeScriptForAllSelections();
                        break;
                }
            }
            catch (Interfaces.Scripting.ScriptInvocationException invocEx)
            {
                Trace.WriteLine($"Failed to invoke script method {MethodName} :" + invocEx.Message);
                throw;
            }
            return value;
        }

        /// <summary>
        /// Each call to DoInvoke runs the script again, so each item or configuration pair can
        /// receive a different result. The keys list stops duplicates from being invoked twice: for
        /// configuration "A" and item key "K" the key is "A@K", so the same item listed twice is
        /// handled once for A.
        /// </summary>
        private void InvokeScriptForEachSelection()
        {
            if (SelectedItemProxy == null) return;
            // Without a ParameterPath there is nowhere to store results, so the script is not run
            // at all.
            if (string.IsNullOrEmpty(ParameterPath)) return;
            List<string> keys = new List<string>();
            foreach (ISelection sel in SelectedItemProxy.Selections)
            {
                var behavior = sel.Behavior;
                ParameterValue results = ParameterValue.Empty;
                // A configuration-specific selection gets one value for each proxy configuration
                // it actually has; configurations it lacks are skipped.
                if (behavior == ConfigurationBehavior.ConfigurationSpecific)
                {
                    foreach (IConfigurationInfo ci in SelectedItemProxy.Configurations)
                    {
                        if (sel.ConfigurationExists(ci.Name))
                        {
                            string sKey = string.Format("{0}@{1}", ci.Name, sel.Info.Key);
                            if (!keys.Contains(sKey))
                            {
                                keys.Add(sKey);
                                results = DoInvoke();
                                try
                                {
                                    // A failed write is swallowed, so one bad selection does not
                                    // stop the rest.
                                    sel.SetParameterValue(ParameterPath, ci.Name, results);
                                }
                                catch (Exception)
                                {

                                }
                            }
                        }
                    }
                }
                else
                {
                    if (!keys.Contains(sel.Info.Key))
                    {
                        keys.Add(sel.Info.Key);
                        results = DoInvoke();
                        try
                        {
                            sel.SetParameterValue(ParameterPath, results);
                        }
                        catch (Exception)
                        {

                        }
                    }
                }
            }
        }

        /// <summary>
        /// The script runs before the loop, so it runs even when there are no selections, and every
        /// selection shares the same result. No duplicate check is made, so a repeated selection is
        /// written twice. Write failures are swallowed and the loop continues.
        /// </summary>
        private void InvokeScriptForAllSelections()
        {
            if (SelectedItemProxy == null) return;
            if (string.IsNullOrEmpty(ParameterPath)) return;
            ParameterValue results = DoInvoke();
            foreach (ISelection sel in SelectedItemProxy.Selections)
            {
                var behavior = sel.Behavior;
                if (behavior == ConfigurationBehavior.ConfigurationSpecific)
                {
                    foreach (IConfigurationInfo ci in SelectedItemProxy.Configurations)
                    {
                        if (sel.ConfigurationExists(ci.Name))
                        {
                            try
                            {
                                sel.SetParameterValue(ParameterPath, ci.Name, results);
                            }
                            catch (Exception)
                            {

                            }
                        }
                    }
                }
                else
                {
                    try
                    {
                        sel.SetParameterValue(ParameterPath, results);
                    }
                    catch (Exception)
                    {

                    }
                }
            }
        }

        /// <summary>
        /// Returns Empty without calling the host while it reports compile errors. Expression
        /// receives the result's ToString text and EvaluatedValue the raw object; a null result
        /// leaves Expression as it was in Empty.
        /// </summary>
        private ParameterValue DoInvoke()
        {
            ParameterValue result = ParameterValue.Empty;
            if (Implementation.CompileErrors.Count > 0) return result;
            //do the invocation
            var invokeResult = Implementation.Invoke(MethodName, Parameter);
            if(invokeResult != null)
            {
                result.Expression = invokeResult.ToString();
            }
            result.EvaluatedValue = invokeResult;
            return result;
        }
    }
}

/*
 * Provides WPF helpers used from XAML: an attached binding that calls a named method when a routed
 * event fires, an attached flag that opens hyperlink targets outside the application, numeric and
 * pass-through multi-value converters, an ObservableCollection that sorts itself in place, and a
 * splitter that keeps a delimited string and its fields in step. The attached properties pass
 * their host element to a handler or binding object when set, and release it when cleared.
 * StringSplitter and its Substring items call back into each other on every value change. A shared
 * busy flag stops one edit from bouncing back and forth between them.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Text;
using System.Diagnostics;
using System.Reflection;
using System.Windows;
using System.Windows.Data;
using System.Windows.Documents;
using System.Windows.Markup;
using System.Windows.Navigation;
using System.Xml.Linq;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace SolbeLia.Wpf
{
    /// <summary>
    /// Attached to an element through EventBinding, an instance subscribes to Event on that
    /// element. Each time the event fires, it calls the public method named MethodName on
    /// TargetObject. Event and the element may be supplied in either order. The handler is attached
    /// once both are set, and moved whenever either one changes.
    /// </summary>
    public class EventMethodBinding : FrameworkElement
    {
        private UIElement _eventSource;
        private RoutedEvent _event;
        private string _methodName;

        #region EventMethodBinding Dependency Property

        /// <summary>
        /// Replacing this attached value with another instance lets OnEventBindingChanged detach
        /// the old instance and attach the new one.
        /// </summary>
        public static readonly DependencyProperty EventBindingProperty = DependencyProperty.RegisterAttached("EventBinding", typeof(EventMethodBinding), typeof(EventMethodBinding), new PropertyMetadata((EventMethodBinding)null, new PropertyChangedCallback(OnEventBindingChanged)));

        public static EventMethodBinding GetEventBinding(DependencyObject element)
        {
            if (element == (DependencyObject)null)
            {
                throw new ArgumentNullException("element");
            }
            return (EventMethodBinding)element.GetValue(EventMethodBinding.EventBindingProperty);
        }

        public static void SetEventBinding(DependencyObject element, EventMethodBinding value)
        {
            if (element == (DependencyObject)null)
            {
                throw new ArgumentNullException("element");
            }
            element.SetValue(EventMethodBinding.EventBindingProperty, value);
        }

        /// <summary>
        /// The new binding gets the element as its event source. Its own DataContext is bound to
        /// the element's DataContext, so bindings on TargetObject or Parameter written without an
        /// explicit source resolve against the element's data. The element must be a UIElement, or
        /// the cast throws. The old binding only loses its event source; its DataContext binding
        /// stays in place.
        /// </summary>
        private static void OnEventBindingChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (e.NewValue != null)
            {
                EventMethodBinding binding = e.NewValue as EventMethodBinding;
                binding.EventSource = (UIElement)d;
                System.Windows.Data.Binding contextBinding = new System.Windows.Data.Binding("DataContext");
                contextBinding.Source = d;
                binding.SetBinding(EventMethodBinding.DataContextProperty, contextBinding);
                binding = null;
            }
            if (e.OldValue != null)
            {
                EventMethodBinding binding = e.OldValue as EventMethodBinding;
                binding.EventSource = null;
                binding = null;
            }
        }

        /// <summary>
        /// Setting this detaches the handler from the previous element before switching, so an
        /// instance listens on at most one element at a time.
        /// </summary>
        private UIElement EventSource
        {
            get
            {
                return _eventSource;
            }
            set
            {
                if ((_eventSource != null) && (_event != null))
                {
                    this.DetachEventHandlersFrom(_eventSource, _event);
                }
                _eventSource = value;
                if ((_eventSource != null) && (_event != null))
                {
                    this.AttachEventHandlersTo(_eventSource, _event);
                }
            }
        }

        public RoutedEvent Event
        {
            get
            {
                return _event;
            }
            set
            {
                // Uses the same detach, switch, attach order as EventSource; assigning null to
                // either one leaves the handler removed.
                if ((_eventSource != null) && (_event != null))
                {
                    this.DetachEventHandlersFrom(_eventSource, _event);
                }
                _event = value;
                if ((_eventSource != null) && (_event != null))
                {
                    this.AttachEventHandlersTo(_eventSource, (RoutedEvent)_event);
                }
            }
        }

        public object TargetObject
        {
            get
            {
                return this.GetValue(EventMethodBinding.TargetObjectProperty);
            }
            set
            {
                this.SetValue(EventMethodBinding.TargetObjectProperty, value);
            }
        }

        public string MethodName
        {
            get
            {
                return _methodName;
            }
            set
            {
                _methodName = value;
            }
        }
        #endregion

        #region AttachEventHandlers

        private void AttachEventHandlersTo(UIElement eventSource, RoutedEvent @event)
        {
            if (eventSource == (UIElement)null)
            {
                throw new ArgumentNullException("eventSource");
            }
            if (@event == (RoutedEvent)null)
            {
                throw new InvalidOperationException("Event==NULL");
            }
            RoutedEventHandler eventSourceHandler = new RoutedEventHandler(this.HandleEvent);
            eventSource.AddHandler((RoutedEvent)@event, (Delegate)eventSourceHandler);
        }

        private void DetachEventHandlersFrom(UIElement eventSource, RoutedEvent @event)
        {
            if (eventSource == (UIElement)null)
            {
                throw new ArgumentNullException("eventSource");
            }
            if (@event == (RoutedEvent)null)
            {
                throw new InvalidOperationException("Event==NULL");
            }
            // A fresh delegate still removes the one added earlier, because delegates compare
            // equal when their target and method match.
            eventSource.RemoveHandler((RoutedEvent)@event, (Delegate)new RoutedEventHandler(this.HandleEvent));
        }
        #endregion

        /// <summary>
        /// The argument list has no items, or one item when Parameter is non-null, so the target
        /// method must take no parameter or exactly one. Example: with Parameter bound to 5 and
        /// MethodName "Save", it calls TargetObject.Save(5). A null TargetObject, or a name that
        /// matches no public method, lets the event pass with no effect.
        /// </summary>
        protected virtual void HandleEvent(object sender, RoutedEventArgs e)
        {
            if (this.TargetObject == null)
            {
                return;
            }
            object[] args = new object[0];
            if (this.Parameter != null)
            {
                args = new object[1] { this.Parameter };
            }
            MethodInfo methodInfo = this.TargetObject.GetType().GetMethod(this.MethodName);
            if (methodInfo == null)
            {
                return;
            }
            try
            {
                // The method's result is stored in ReturnValue, where it can be bound; a void
                // method stores null.
                this.ReturnValue = methodInfo.Invoke(this.TargetObject, args);
            }
            catch (Exception ex)
            {
                // Failures are written to the trace output and then rethrown to whatever raised
                // the event.
                Trace.WriteLine(ex);
                throw;
            }
        }

        #region Dependency Properties

        #region ReturnValue Dependency Property

        public static readonly DependencyProperty ReturnValueProperty = DependencyProperty.Register("ReturnValue", typeof (object), typeof (EventMethodBinding), new FrameworkPropertyMetadata((PropertyChangedCallback)null));

        public object ReturnValue
        {
            get
            {
                return GetValue(ReturnValueProperty);
            }
            set
            {
                SetValue(ReturnValueProperty, value);
            }
        }
        #endregion

        #region Parameter Dependency Property

        public static readonly DependencyProperty ParameterProperty = DependencyProperty.Register("Parameter", typeof (object), typeof (EventMethodBinding), new FrameworkPropertyMetadata((PropertyChangedCallback)null));

        public object Parameter
        {
            get
            {
                return GetValue(ParameterProperty);
            }
            set
            {
                SetValue(ParameterProperty, value);
            }
        }
        #endregion

        #region TargetObject Dependency Property

        /// <summary>
        /// Holds the object whose method is called; as a dependency property it can be bound, for
        /// example against the DataContext taken from the host element in OnEventBindingChanged.
        /// </summary>
        public static readonly DependencyProperty TargetObjectProperty = DependencyProperty.Register("TargetObject", typeof (object), typeof (EventMethodBinding), new FrameworkPropertyMetadata((PropertyChangedCallback)null));
        #endregion

        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {
            base.OnPropertyChanged(e);
        }
        #endregion

    }
}

namespace SolbeLia.Wpf
{

    /// <summary>
    /// Setting LaunchDefaultBrowser to true on an element subscribes it to
    /// Hyperlink.RequestNavigate. Since that event bubbles, hyperlinks anywhere inside the element
    /// are covered.
    /// </summary>
    public class Hyperlinks
    {
        #region LaunchDefaultBrowser Property

        public static readonly DependencyProperty LaunchDefaultBrowserProperty = DependencyProperty.RegisterAttached("LaunchDefaultBrowser", typeof(bool), typeof(Hyperlinks), new FrameworkPropertyMetadata(false, new PropertyChangedCallback(DefaultBrowserChangd)));

        public static bool GetLaunchDefaultBrowser(DependencyObject element)
        {
            if (element == (DependencyObject)null)
            {
                throw new ArgumentNullException("element");
            }
            return Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(element.GetValue(Hyperlinks.LaunchDefaultBrowserProperty));
        }

        public static void SetLaunchDefaultBrowser(DependencyObject element, bool value)
        {
            if (element == (DependencyObject)null)
            {
                throw new ArgumentNullException("element");
            }
            element.SetValue(Hyperlinks.LaunchDefaultBrowserProperty, value);
        }

        /// <summary>
        /// True adds and false removes the same static handler; removal with a new delegate works
        /// because delegates to one static method compare equal. Elements that are not a UIElement,
        /// ContentElement or UIElement3D are ignored by ElementUtility.
        /// </summary>
        private static void DefaultBrowserChangd(object sender, DependencyPropertyChangedEventArgs e)
        {
            DependencyObject dependencyObject = sender as DependencyObject;
            if (dependencyObject != (DependencyObject)null)
            {
                if (Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(e.NewValue))
                {
                    ElementUtility.AddHandler(dependencyObject, Hyperlink.RequestNavigateEvent, new RequestNavigateEventHandler(RequestNavigateEventHandler));
                }
                else
                {
                    ElementUtility.RemoveHandler(dependencyObject, Hyperlink.RequestNavigateEvent, new RequestNavigateEventHandler(RequestNavigateEventHandler));
                }
            }
        }

        private static void RequestNavigateEventHandler(object sender, RequestNavigateEventArgs e)
        {
            // The URI text is handed to the operating system to open with its registered program.
            // Marking the event handled keeps the hosting navigation window or frame from also
            // navigating to it.
            Process.Start(e.Uri.ToString());
            e.Handled = true;
        }
        #endregion

    }
}

namespace SolbeLia.Wpf
{
    /// <summary>
    /// Routes the handler to whichever routed-event base the target derives from. The three types
    /// are separate hierarchies, so at most one branch runs, and any other DependencyObject is left
    /// untouched without error.
    /// </summary>
    public class ElementUtility
    {
        public static void AddHandler(DependencyObject target, RoutedEvent @event, Delegate handler)
        {
            if (target == (DependencyObject)null)
            {
                throw new ArgumentNullException("target");
            }
            UIElement uiElement = target as UIElement;
            if (uiElement != (UIElement)null)
            {
                uiElement.AddHandler(@event, handler);
            }
            ContentElement contentElement = target as ContentElement;
            if (contentElement != (ContentElement)null)
            {
                contentElement.AddHandler(@event, handler);
            }
            UIElement3D uiElement3D = target as UIElement3D;
            if (uiElement3D != (UIElement3D)null)
            {
                uiElement3D.AddHandler(@event, handler);
            }
        }

        public static void RemoveHandler(DependencyObject target, RoutedEvent @event, Delegate handler)
        {
            if (target == (DependencyObject)null)
            {
                throw new ArgumentNullException("target");
            }
            UIElement uiElement = target as UIElement;
            if (uiElement != (UIElement)null)
            {
                uiElement.RemoveHandler(@event, handler);
            }
            ContentElement contentElement = target as ContentElement;
            if (contentElement != (ContentElement)null)
            {
                contentElement.RemoveHandler(@event, handler);
            }
            UIElement3D uiElement3D = target as UIElement3D;
            if (uiElement3D != (UIElement3D)null)
            {
                uiElement3D.RemoveHandler(@event, handler);
            }
        }
    }
}

namespace SolbeLia.Wpf
{
    /// <summary>
    /// Folds all non-null bound values from left to right with DoOperation, after TryConvert turns
    /// each one into T. If any value fails to convert, or any step fails, the whole result becomes
    /// Binding.DoNothing, which leaves the target unchanged.
    /// </summary>
    public abstract class MathematicOperationMultiValueConverter<T> : IMultiValueConverter
    {
        protected abstract bool TryConvert(object value, ref T result);
        protected abstract bool DoOperation(T operand1, T operand2, ref T result);

        #region Implementation of IMultiValueConverter

        /// <summary>
        /// Example with the multiply subclass: values {6, null, "2", 3} skip the null and start at
        /// 6, then 6*2=12 and 12*3=36, so 36 is returned. When every value is null or the array is
        /// empty, default(T) is returned, which is 0.0 for double. second receives each newly
        /// converted value, and first carries the running total.
        /// </summary>
        public object Convert(object[] values, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            T first = default(T);
            T second = default(T);
            T result = default(T);
            bool isFirst = true;
            foreach (object value in values)
            {
                if (value == null)
                {
                    continue;
                }
                if (!TryConvert(value, ref second))
                {
                    return Binding.DoNothing;
                }
                if (isFirst)
                {
                    first = second;
                    isFirst = false;
                }
                else
                {
                    if (!DoOperation(first, second, ref result))
                    {
                        return Binding.DoNothing;
                    }
                    first = result;
                }
            }

            return first;
        }

        /// <summary>
        /// Returns DoNothing for every source, so a two-way binding never writes back into its
        /// sources.
        /// </summary>
        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, System.Globalization.CultureInfo culture)
        {
            List<object> list = new List<object>();
            foreach (Type type in targetTypes)
            {
                list.Add(Binding.DoNothing);
            }
            return list.ToArray();
        }
        #endregion
    }

    public class MultiplyDoubleMultiValueConverter : MathematicOperationMultiValueConverter<double>
    {
        protected override bool DoOperation(double operand1, double operand2, ref double result)
        {
            result = operand1 * operand2;
            return true;
        }

        protected override bool TryConvert(object value, ref double result)
        {
            // Converts through the value's text, so both numbers and numeric strings work; the
            // parse uses the current culture's number format.
            return double.TryParse(value.ToString(), out result);
        }
    }

    public class DivideDoubleMultiValueConverter : MathematicOperationMultiValueConverter<double>
    {
        protected override bool DoOperation(double operand1, double operand2, ref double result)
        {
            // A zero divisor aborts the whole conversion. For example, {12, 3, 0} reaches 4 and
            // then returns Binding.DoNothing instead of infinity.
            if (operand2 == 0.0)
            {
                return false;
            }
            result = operand1 / operand2;
            return true;
        }

        protected override bool TryConvert(object value, ref double result)
        {
            return double.TryParse(value.ToString(), out result);
        }
    }

    /// <summary>
    /// Passes the bound values array itself to the target, in the order the bindings are declared.
    /// </summary>
    public class MultiBindingArrayConverter : IMultiValueConverter
    {
        #region Implementation of IMultiValueConverter

        public object Convert(object[] values, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            return values;
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, System.Globalization.CultureInfo culture)
        {
            object[] objArray = new object[checked(((Array)targetTypes).Length + 1)];
            int index = 0;

            for (; index <= targetTypes.Length; index++)
            {
                objArray[index] = Binding.DoNothing;
            }
            return objArray;
        }
        #endregion
    }

    /// <summary>
    /// Lets XAML create the converter inline as a markup extension; each use yields a new instance.
    /// </summary>
    public class MultiBindingArrayConverterExtension : MarkupExtension
    {
        #region Overrides of MarkupExtension

        public override object ProvideValue(System.IServiceProvider serviceProvider)
        {
            return new MultiBindingArrayConverter();
        }
        #endregion
    }
}

namespace SolbeLia.Wpf
{
    public class SelectorHelper
    {
        private void Foo()
        {
        }
    }
}

namespace SolbeLia.Wpf
{

    /// <summary>
    /// An ObservableCollection that reorders its own items by key or comparer, using Move rather
    /// than replacing its contents.
    /// </summary>
    public class SortableObservableCollection<T> : ObservableCollection<T>
    {
        public SortableObservableCollection()
            : base()
        {
        }

        public void Sort(IComparer<T> comparer)
        {
            // Sorts by the items themselves, using the supplied comparer on T.
            this.Sort<T>(item => item, comparer);
        }

        public void Sort<TKey>(Func<T, TKey> selector)
        {
            // Uses the default comparer for TKey. OrderBy is stable, so items with equal keys keep
            // their relative order.
            this.InternalSort(this.Items.OrderBy(selector));
        }

        public void Sort<TKey>(Func<T, TKey> selector, IComparer<TKey> comparer)
        {
            this.InternalSort(this.Items.OrderBy(selector, comparer));
        }

        /// <summary>
        /// Each item is moved to its sorted position in turn. The search starts at that position,
        /// so equal items resolve to an occurrence not yet placed. Each Move raises a
        /// collection change instead of a single reset, and the cost grows with the square of the
        /// count.
        /// </summary>
        private void InternalSort(IEnumerable<T> items)
        {
            // The sorted order is copied to a list first, because OrderBy reads Items lazily and
            // the moves below change Items. Example: [c, a, b] sorts to [a, b, c]. At i=0, a is
            // found at 1 and moved to 0, giving [a, c, b]. At i=1, b is found at 2 and moved to 1,
            // giving [a, b, c]. At i=2, c is already in place.
            List<T> sortedItems = items.ToList();
            for (int i = 0; i < sortedItems.Count; i++)
            {
                int j = i;
                // The search stays in range as long as each sorted item is found by default
                // equality at or after i. That holds because the list reorders the same items, and
                // every position before i already holds its final item.
                while (!EqualityComparer<T>.Default.Equals(this.Items[j], sortedItems[i]))
                {
                    j++;
                }
                Move(j, i);
            }
        }
    }
}

namespace SolbeLia.Wpf
{
    public class StringSplitterDictionary : Dictionary<string, StringSplitter>
    {
    }

    /// <summary>
    /// Keeps Value, a separator-delimited string, in step with Substrings, which has one item per
    /// field. A change to Value splits it into the items, and a change to an item rebuilds Value.
    /// Separator defaults to ';', and changing it does not re-split the current Value.
    /// </summary>
    public class StringSplitter : DependencyObject
    {
        private char _separator;
        private SubstringCollection _substrings;
        /// <summary>
        /// Set while Split or Concatenate runs, so the change notifications they trigger in the
        /// opposite direction return at once instead of recursing.
        /// </summary>
        private bool _isWorking;

        public static readonly DependencyProperty ValueProperty = DependencyProperty.Register("Value", typeof(string), typeof(StringSplitter), new FrameworkPropertyMetadata(string.Empty));

        public StringSplitter()
        {
            _separator = ";".ToCharArray()[0];
            _substrings = new SubstringCollection(this);
        }

        public char Separator
        {
            get
            {
                return _separator;
            }
            set
            {
                _separator = value;
            }
        }

        public string Value
        {
            get
            {
                return Conversions.ToString(this.GetValue(ValueProperty));
            }
            set
            {
                this.SetValue(ValueProperty, value);
            }
        }

        public SubstringCollection Substrings
        {
            get
            {
                return _substrings;
            }
        }

        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {
            base.OnPropertyChanged(e);

            if (e.Property == ValueProperty)
            {
                Split();
            }
        }

        /// <summary>
        /// Reading Substrings[index] past the end adds items, so the collection grows to the number
        /// of parts but never shrinks, and surplus items are cleared to empty. Example: Value
        /// "a;;c" with one item gives "a", "" and a new "c". Value "x" with three items gives "x",
        /// "" and "".
        /// </summary>
        internal void Split()
        {
            if (_isWorking)
            {
                return;
            }
            _isWorking = true;
            try
            {
                // An empty Value clears every item's text and keeps the item count.
                if (Value == null || Value.Equals(string.Empty))
                {
                    foreach (Substring substring in Substrings)
                    {
                        substring.Value = string.Empty;
                    }
                    return;
                }

                var parts = Value.Split(Separator);
                // count is the last index to visit: the larger of the part count and the item
                // count, minus one.
                var count = Conversions.ToInteger(Interaction.IIf(parts.Length > Substrings.Count, parts.Length, Substrings.Count)) - 1;

                for (var index = 0; index <= count; ++index)
                {
                    if (index < parts.Length)
                    {
                        Substrings[index].Value = parts[index];
                    }
                    else
                    {
                        Substrings[index].Value = string.Empty;
                    }
                }
            }
            catch (Exception ex)
            {
                throw;
            }
            finally
            {
                _isWorking = false;
            }
        }

        /// <summary>
        /// Joins the non-empty items, writing one separator per position passed so that each item
        /// keeps its index; empty items at the end add nothing. Example: items "a", "", "c", ""
        /// give "a;;c", and items "", "b" give ";b".
        /// </summary>
        internal void Concatenate()
        {
            if (_isWorking)
            {
                return;
            }
            _isWorking = true;
            try
            {
                var builder = new StringBuilder();
                var indexOffset = 0;

                foreach (Substring substring in Substrings)
                {
                    if (!string.IsNullOrEmpty(substring.Value))
                    {
                        // indexOffset counts positions since the last written item, so the first
                        // non-empty item at index k gets k leading separators.
                        builder.Append(Separator, indexOffset);
                        indexOffset = 0;
                        builder.Append(substring.Value);
                    }
                    ++indexOffset;
                }

                // Assigning Value raises OnPropertyChanged, but the Split it calls returns at once
                // because _isWorking is still set.
                Value = builder.ToString();
            }
            catch (Exception ex)
            {
                throw;
            }
            finally
            {
                _isWorking = false;
            }
        }
    }
    /// <summary>
    /// Every item belongs to the splitter given at construction, and new items are created with
    /// that splitter.
    /// </summary>
    public class SubstringCollection : Collection<Substring>
    {
        //   Members

        //internals
        private StringSplitter _splitter;

        //  Constructors

        internal SubstringCollection(StringSplitter Splitter)
        {
            _splitter = Splitter;
        }

        //  Internal Properties

        internal StringSplitter Splitter
        {
            get
            {
                return _splitter;
            }
        }

        //  Public Properties

        public new Substring this[int index]
        {
            // Reading an index at or past Count appends new items up to that index, so any
            // non-negative index is valid; for example, index 2 on an empty collection adds three
            // items. This indexer hides the base one, so the growth happens only through a
            // SubstringCollection reference, and it has no setter.
            get
            {
                if (index < 0)
                {
                    throw new ArgumentOutOfRangeException("index");
                }

                var count = Count;
                if (index >= count)
                {
                    for (var i = count; i <= index; ++i)
                    {
                        Add(new Substring(_splitter));
                    }
                }

                return base[index];
            }
        }
    }

    /// <summary>
    /// One field of a StringSplitter; setting its Value asks the owning splitter to rebuild the
    /// joined string.
    /// </summary>
    public class Substring : DependencyObject
    {
        private StringSplitter _splitter;

        /// <summary>
        /// Defaults to null, which Concatenate treats like an empty field.
        /// </summary>
        public static readonly DependencyProperty ValueProperty = DependencyProperty.Register("Value", typeof(string), typeof(Substring), new FrameworkPropertyMetadata(null));

        internal Substring(StringSplitter Splitter)
        {
            _splitter = Splitter;
        }

        internal StringSplitter Splitter
        {
            get
            {
                return _splitter;
            }
        }

        public string Value
        {
            get
            {
                return Conversions.ToString(this.GetValue(ValueProperty));
            }
            set
            {
                this.SetValue(ValueProperty, value);
            }
        }

        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {
            base.OnPropertyChanged(e);

            if (e.Property == ValueProperty)
            {
                // During Split this call returns at once, because the splitter is already busy.
                Splitter.Concatenate();
            }
        }
    }

    /// <summary>
    /// Splits the value of an XML attribute and keeps the two in step. Attribute changes flow into
    /// Value, and Value changes, including those made by editing a Substring, are written back into
    /// the attribute.
    /// </summary>
    public class XAttributeValueSplitter : StringSplitter
    {
        public XAttributeValueSplitter(XAttribute attribute)
        {
            // The attribute must be stored before Value is set, because setting Value runs
            // OnPropertyChanged, which writes to the attribute.
            _valueAttribute = attribute;
            Value = attribute.Value;
        }

        private XAttribute _valueAttributeVal;

        /// <summary>
        /// Switching to another attribute unsubscribes from the old one first. A new delegate
        /// instance still removes the earlier one, because both refer to the same method on this
        /// object. The setter locks this instance while it runs.
        /// </summary>
        private XAttribute _valueAttribute
        {
            get
            {
                return _valueAttributeVal;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                var valueAttributeChangedEventHandler = new EventHandler<XObjectChangeEventArgs>(_valueAttribute_Changed);
                if (_valueAttributeVal != null)
                {
                    _valueAttributeVal.Changed -= valueAttributeChangedEventHandler;
                }
                _valueAttributeVal = value;
                if (_valueAttributeVal != null)
                {
                    _valueAttributeVal.Changed += valueAttributeChangedEventHandler;
                }
            }
        }

        private void _valueAttribute_Changed(object sender, XObjectChangeEventArgs e)
        {
            // Only value changes are copied; other changes to the attribute are ignored.
            if (e.ObjectChange == XObjectChange.Value)
            {
                Value = _valueAttribute.Value;
            }
        }

        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {
            base.OnPropertyChanged(e);

            if (e.Property == StringSplitter.ValueProperty)
            {
                // Writing back an equal string can raise the attribute's Changed event again. The
                // resulting assignment of the same text to Value does not change the dependency
                // property, so the exchange stops there.
                _valueAttribute.Value = Value;
            }
        }
    }
}

// Types of the shared QuaneniaSoftware.Windows framework that the ribbon's code uses; that framework's
// source is not in the repository. Only what the ribbon calls is written here.
using System;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Reflection;
using System.Windows;
using System.Windows.Input;
using System.Windows.Markup;
using System.Windows.Media;

namespace QuaneniaSoftware.Windows {

	/// <summary>An element that lets other objects add and remove its logical children.</summary>
	internal interface ILogicalParent {
		void AddLogicalChild(object child);
		void RemoveLogicalChild(object child);
	}

	/// <summary>An observable collection whose change notifications can be held back during a batch of changes.</summary>
	public class DeferrableObservableCollection<T> : ObservableCollection<T> {
		private int updateCount;
		private bool isChanged;

		public void BeginUpdate() {
			this.updateCount++;
		}

		public void EndUpdate() {
			if ((this.updateCount == 0) || (--this.updateCount > 0) || (!this.isChanged))
				return;
			this.isChanged = false;
			this.OnPropertyChanged(new PropertyChangedEventArgs("Count"));
			this.OnPropertyChanged(new PropertyChangedEventArgs("Item[]"));
			this.OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
		}

		protected override void OnCollectionChanged(NotifyCollectionChangedEventArgs e) {
			if (this.updateCount > 0)
				this.isChanged = true;
			else
				base.OnCollectionChanged(e);
		}

		protected override void OnPropertyChanged(PropertyChangedEventArgs e) {
			if (this.updateCount == 0)
				base.OnPropertyChanged(e);
		}
	}

	/// <summary>Event data for a property about to change from one value to another.</summary>
	public class PropertyChangingRoutedEventArgs<T> : RoutedEventArgs {
		public PropertyChangingRoutedEventArgs(T oldValue, T newValue) {
			this.OldValue = oldValue;
			this.NewValue = newValue;
		}

		public PropertyChangingRoutedEventArgs(RoutedEvent routedEvent, T oldValue, T newValue) : base(routedEvent) {
			this.OldValue = oldValue;
			this.NewValue = newValue;
		}

		public bool Cancel { get; set; }
		public T NewValue { get; private set; }
		public T OldValue { get; private set; }
	}

	/// <summary>Event data for a routed event that handlers may cancel.</summary>
	public class CancelRoutedEventArgs : RoutedEventArgs {
		public CancelRoutedEventArgs(RoutedEvent routedEvent, object source) : base(routedEvent, source) {
		}

		public bool Cancel { get; set; }
	}

	/// <summary>Event data for a changed object property.</summary>
	public class ObjectPropertyChangedRoutedEventArgs : RoutedEventArgs {
		public ObjectPropertyChangedRoutedEventArgs(RoutedEvent routedEvent, object oldValue, object newValue) : base(routedEvent) {
			this.OldValue = oldValue;
			this.NewValue = newValue;
		}

		public object NewValue { get; private set; }
		public object OldValue { get; private set; }
	}

	/// <summary>Event data that carries an item.</summary>
	public class ObjectItemRoutedEventArgs : RoutedEventArgs {
		public ObjectItemRoutedEventArgs(object item) {
			this.Item = item;
		}

		public object Item { get; set; }
	}

	/// <summary>Event data that carries a <see cref="DependencyObject"/> item.</summary>
	public class DependencyObjectItemRoutedEventArgs : RoutedEventArgs {
		public DependencyObjectItemRoutedEventArgs(DependencyObject item) {
			this.Item = item;
		}

		public DependencyObject Item { get; set; }
	}
}

namespace QuaneniaSoftware.Windows.Media {

	/// <summary>Visual tree walks used by the ribbon.</summary>
	internal static class VisualTreeHelperExtended {

		private static DependencyObject GetParent(DependencyObject obj) {
			DependencyObject parent = ((obj is Visual) || (obj is System.Windows.Media.Media3D.Visual3D)) ? VisualTreeHelper.GetParent(obj) : null;
			return parent ?? LogicalTreeHelper.GetParent(obj);
		}

		internal static DependencyObject GetAncestor(DependencyObject obj, Type ancestorType) {
			return (obj == null) ? null : GetCurrentOrAncestor(GetParent(obj), ancestorType);
		}

		internal static DependencyObject GetCurrentOrAncestor(DependencyObject obj, Type ancestorType) {
			while ((obj != null) && (!ancestorType.IsInstanceOfType(obj)))
				obj = GetParent(obj);
			return obj;
		}

		internal static DependencyObject GetRoot(DependencyObject obj) {
			DependencyObject parent;
			while ((obj != null) && ((parent = GetParent(obj)) != null))
				obj = parent;
			return obj;
		}

		internal static bool IsVisual(DependencyObject obj) {
			return (obj is Visual) || (obj is System.Windows.Media.Media3D.Visual3D);
		}

		internal static bool IsMouseOver(UIElement element, MouseEventArgs e) {
			return new Rect(new Point(), element.RenderSize).Contains(e.GetPosition(element));
		}
	}
}

namespace QuaneniaSoftware.Windows.Themes {

	/// <summary>Holds the application theme and the theme of each element.</summary>
	public static class ThemeManager {
		private static string currentTheme;

		public static readonly DependencyProperty ThemeProperty = DependencyProperty.RegisterAttached("Theme", typeof(string), typeof(ThemeManager), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.Inherits));

		public static event EventHandler CurrentThemeChanged;

		public static string CurrentTheme {
			get { return currentTheme; }
			set {
				if (currentTheme == value)
					return;
				currentTheme = value;
				CurrentThemeChanged?.Invoke(null, EventArgs.Empty);
			}
		}

		public static string GetTheme(DependencyObject obj) {
			if (obj == null)
				throw new ArgumentNullException("obj");
			return (string)obj.GetValue(ThemeProperty);
		}

		public static void SetTheme(DependencyObject obj, string value) {
			if (obj == null)
				throw new ArgumentNullException("obj");
			obj.SetValue(ThemeProperty, value);
		}
	}

	/// <summary>A resource dictionary that belongs to a themed group.</summary>
	public abstract class ThemedResourceDictionary : ResourceDictionary {
		public abstract string Group { get; }

		/// <summary>Returns the pack URI of a resource in the given assembly.</summary>
		public static Uri GetLocationUri(Assembly assembly, string location) {
			return new Uri(string.Format("pack://application:,,,/{0};component/{1}", assembly.GetName().Name, location), UriKind.Absolute);
		}
	}

	/// <summary>Registers the theme dictionaries of an assembly with the <see cref="ThemeManager"/>.</summary>
	public abstract class AssemblyThemedResourceDictionaryRegistrar {
		public abstract void Register();
	}

	/// <summary>A named group of theme colors and the color that tints it.</summary>
	public class TintGroup {
		public TintGroup(string name, Color tintColor) {
			this.Name = name;
			this.TintColor = tintColor;
		}

		public string Name { get; private set; }
		public Color TintColor { get; private set; }
	}
}

namespace QuaneniaSoftware.Windows.Serialization {

	/// <summary>Saves objects to XAML text and loads them back.</summary>
	internal class XamlSerializer {
		internal object LoadFromString(string value) {
			return string.IsNullOrEmpty(value) ? null : XamlReader.Parse(value);
		}

		internal string SaveToString(object value) {
			return XamlWriter.Save(value);
		}
	}
}

// Namespaces the ribbon's files import without using any of their types.
namespace QuaneniaSoftware.Media { }
namespace QuaneniaSoftware.Windows.Controls.Ribbon.Internal { }
namespace QuaneniaSoftware.Windows.Controls.Ribbon.Resources { }

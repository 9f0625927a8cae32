using System;
using System.Collections;
using System.Collections.Specialized;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives
{
	/// <summary>
	/// Represents a quick access toolbar that splits its items into visible and overflowed items.
	/// </summary>
	[ContentProperty("ItemsSource")]
	[TemplatePart(Name = QuickAccessToolBar.PART_OverflowItemsControl, Type = typeof(ItemsControl))]
	[TemplatePart(Name = QuickAccessToolBar.PART_VisibleItemsControl, Type = typeof(ItemsControl))]
	public class QuickAccessToolBar : Control, IOverflowableItemsControl
	{
		internal const int DefaultKeyTipOffsetSquared = -8;

		private const string PART_OverflowItemsControl = "PART_OverflowItemsControl";

		private const string PART_VisibleItemsControl = "PART_VisibleItemsControl";

		private DeferrableObservableCollection<UIElement> _overflowedItems = new DeferrableObservableCollection<UIElement>();

		private DeferrableObservableCollection<UIElement> _visibleItems = new DeferrableObservableCollection<UIElement>();

		private double _idealWidth;

		private double _measuredWidth;

		private double _maxAvailableForLastChild;

		/// <summary>
		/// Identifies the <see cref="P:QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives.QuickAccessToolBar.HasItems" /> dependency property.
		/// </summary>
		public static readonly DependencyProperty HasItemsProperty;

		private static readonly DependencyPropertyKey _HasItemsPropertyKey;

		/// <summary>
		/// Identifies the IsApplicationButtonVisible dependency property.
		/// </summary>
		public static readonly DependencyProperty IsApplicationButtonVisibleProperty;

		/// <summary>
		/// Identifies the IsBelowRibbon dependency property.
		/// </summary>
		public static readonly DependencyProperty IsBelowRibbonProperty;

		/// <summary>
		/// Identifies the IsCustomizeButtonVisible dependency property.
		/// </summary>
		public static readonly DependencyProperty IsCustomizeButtonVisibleProperty;

		/// <summary>
		/// Identifies the <see cref="P:QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives.QuickAccessToolBar.IsOverflowed" /> dependency property.
		/// </summary>
		public static readonly DependencyProperty IsOverflowedProperty;

		private static readonly DependencyPropertyKey _IsOverflowedPropertyKey;

		/// <summary>
		/// Identifies the <see cref="P:QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives.QuickAccessToolBar.ItemsSource" /> dependency property.
		/// </summary>
		public static readonly DependencyProperty ItemsSourceProperty;

		internal double IdealWidth => _idealWidth;

		/// <summary>
		/// Gets a value indicating whether the toolbar contains any items.
		/// </summary>
		/// <returns>				<see langword="true" /> if the toolbar contains any items; otherwise, <see langword="false" />.</returns>
		public bool HasItems
		{
			get
			{
				return (bool)GetValue(HasItemsProperty);
			}
			private set
			{
				SetValue(_HasItemsPropertyKey, value);
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether the application button should be visible on the <see cref="T:QuaneniaSoftware.Windows.Controls.Ribbon.RibbonControl" />.
		/// </summary>
		/// <returns>				<see langword="true" /> if the application button should be visible on the <see cref="T:QuaneniaSoftware.Windows.Controls.Ribbon.RibbonControl" />; otherwise, <see langword="false" />.</returns>
		public bool IsApplicationButtonVisible
		{
			get
			{
				return (bool)GetValue(IsApplicationButtonVisibleProperty);
			}
			set
			{
				SetValue(IsApplicationButtonVisibleProperty, value);
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether the toolbar is located below the ribbon.
		/// </summary>
		/// <returns>				<see langword="true" /> if the toolbar is located below the ribbon; otherwise, <see langword="false" />.</returns>
		public bool IsBelowRibbon
		{
			get
			{
				return (bool)GetValue(IsBelowRibbonProperty);
			}
			set
			{
				SetValue(IsBelowRibbonProperty, value);
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether the customize button should be visible on the toolbar.
		/// </summary>
		/// <returns>				<see langword="true" /> if the customize button should be visible on the toolbar; otherwise, <see langword="false" />.</returns>
		public bool IsCustomizeButtonVisible
		{
			get
			{
				return (bool)GetValue(IsCustomizeButtonVisibleProperty);
			}
			set
			{
				SetValue(IsCustomizeButtonVisibleProperty, value);
			}
		}

		/// <summary>
		/// Gets a value indicating whether any items have overflowed.
		/// </summary>
		/// <returns>				<see langword="true" /> if any items have overflowed; otherwise, <see langword="false" />.</returns>
		public bool IsOverflowed
		{
			get
			{
				return (bool)GetValue(IsOverflowedProperty);
			}
			private set
			{
				SetValue(_IsOverflowedPropertyKey, value);
			}
		}

		/// <summary>
		/// Gets or sets an object source used to generate the content of the control.
		/// </summary>
		/// <returns>An object that can be cast to an <see cref="T:System.Collections.IList" />, such as an <see cref="T:System.Collections.ObjectModel.ObservableCollection`1" />.</returns>
		[SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly")]
		public IList ItemsSource
		{
			get
			{
				return (IList)GetValue(ItemsSourceProperty);
			}
			set
			{
				SetValue(ItemsSourceProperty, value);
			}
		}

		/// <summary>
		/// Gets a collection of overflowed <see cref="T:System.Windows.UIElement" /> instance.
		/// </summary>
		/// <returns>A <see cref="T:QuaneniaSoftware.Windows.DeferrableObservableCollection`1" /> of overflowed <see cref="T:System.Windows.UIElement" /> instance.</returns>
		public DeferrableObservableCollection<UIElement> OverflowedItems => _overflowedItems;

		/// <summary>
		/// Gets a collection of visible <see cref="T:System.Windows.UIElement" /> instance.
		/// </summary>
		/// <returns>A <see cref="T:QuaneniaSoftware.Windows.DeferrableObservableCollection`1" /> of visible <see cref="T:System.Windows.UIElement" /> instance.</returns>
		public DeferrableObservableCollection<UIElement> VisibleItems => _visibleItems;

		INotifyCollectionChanged IOverflowableItemsControl.OverflowedItems => OverflowedItems;

		INotifyCollectionChanged IOverflowableItemsControl.VisibleItems => VisibleItems;

		private ItemsControl VisibleItemsControl => GetTemplateChild(PART_VisibleItemsControl) as ItemsControl;

		[SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline")]
		static QuickAccessToolBar()
		{
			_HasItemsPropertyKey = DependencyProperty.RegisterReadOnly("HasItems", typeof(bool), typeof(QuickAccessToolBar), new FrameworkPropertyMetadata(false));
			_IsOverflowedPropertyKey = DependencyProperty.RegisterReadOnly("IsOverflowed", typeof(bool), typeof(QuickAccessToolBar), new FrameworkPropertyMetadata(false));
			HasItemsProperty = _HasItemsPropertyKey.DependencyProperty;
			IsApplicationButtonVisibleProperty = DependencyProperty.Register("IsApplicationButtonVisible", typeof(bool), typeof(QuickAccessToolBar), new FrameworkPropertyMetadata(true));
			IsBelowRibbonProperty = DependencyProperty.Register("IsBelowRibbon", typeof(bool), typeof(QuickAccessToolBar), new FrameworkPropertyMetadata(true));
			IsCustomizeButtonVisibleProperty = DependencyProperty.Register("IsCustomizeButtonVisible", typeof(bool), typeof(QuickAccessToolBar), new FrameworkPropertyMetadata(true));
			IsOverflowedProperty = _IsOverflowedPropertyKey.DependencyProperty;
			ItemsSourceProperty = DependencyProperty.Register("ItemsSource", typeof(IList), typeof(QuickAccessToolBar), new FrameworkPropertyMetadata(null, ItemsSourceChanged));
			System.Windows.Automation.AutomationProperties.NameProperty.OverrideMetadata(typeof(QuickAccessToolBar), new FrameworkPropertyMetadata("Quick Access Toolbar"));
			FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(QuickAccessToolBar), new FrameworkPropertyMetadata(typeof(QuickAccessToolBar)));
			UIElement.FocusableProperty.OverrideMetadata(typeof(QuickAccessToolBar), new FrameworkPropertyMetadata(false));
		}

		private Size ArrangeAndAdjustLastChildMargin(double arrangeWidth)
		{
			_idealWidth = _maxAvailableForLastChild + 2.0;
			Size size = new Size(_idealWidth, DesiredSize.Height);
			int visibleCount = 0;
			if (ItemsSource != null)
			{
				bool flag = false;
				for (int i = 0; i < ItemsSource.Count; i++)
				{
					UIElement uIElement = ItemsSource[i] as UIElement;
					if (uIElement != null)
					{
						_idealWidth += uIElement.DesiredSize.Width;
					}
					if (flag)
					{
						continue;
					}
					if (uIElement != null)
					{
						if (arrangeWidth > 0.0 && size.Width + uIElement.DesiredSize.Width > arrangeWidth)
						{
							flag = true;
							continue;
						}
						size.Width += uIElement.DesiredSize.Width;
					}
					visibleCount++;
				}
			}
			_visibleItems.BeginUpdate();
			try
			{
				_overflowedItems.BeginUpdate();
				try
				{
					_visibleItems.Clear();
					_overflowedItems.Clear();
					if (ItemsSource != null)
					{
						for (int j = 0; j < ItemsSource.Count; j++)
						{
							UIElement element = ItemsSource[j] as UIElement;
							if (element != null)
							{
								if (j < visibleCount)
								{
									_visibleItems.Add(element);
								}
								else
								{
									_overflowedItems.Add(element);
								}
							}
						}
					}
				}
				finally
				{
					_overflowedItems.EndUpdate();
				}
			}
			finally
			{
				_visibleItems.EndUpdate();
			}
			HasItems = _visibleItems.Count + _overflowedItems.Count > 0;
			IsOverflowed = _overflowedItems.Count > 0;
			return size;
		}

		private void CalculateAutoLastChildMargin()
		{
			ItemsControl visibleItemsControl = VisibleItemsControl;
			if (visibleItemsControl == null)
			{
				return;
			}
			Size desiredSize = visibleItemsControl.DesiredSize;
			if (desiredSize.Width > 0.0)
			{
				_maxAvailableForLastChild = Math.Max(0.0, _measuredWidth - (visibleItemsControl.DesiredSize).Width);
			}
			else if (visibleItemsControl.Items.Count == 0)
			{
				_maxAvailableForLastChild = _measuredWidth;
			}
		}

		private void ChildCollection_Changed(object sender, NotifyCollectionChangedEventArgs e)
		{
			ArrangeAndAdjustLastChildMargin(ActualWidth);
		}

		private static void ItemsSourceChanged(DependencyObject target, DependencyPropertyChangedEventArgs e)
		{
			QuickAccessToolBar quickAccessToolBar = (QuickAccessToolBar)target;
			INotifyCollectionChanged notifyCollectionChanged = e.OldValue as INotifyCollectionChanged;
			INotifyCollectionChanged notifyCollectionChanged2 = e.NewValue as INotifyCollectionChanged;
			if (notifyCollectionChanged != null)
			{
				notifyCollectionChanged.CollectionChanged -= quickAccessToolBar.ChildCollection_Changed;
			}
			if (notifyCollectionChanged2 != null)
			{
				notifyCollectionChanged2.CollectionChanged += quickAccessToolBar.ChildCollection_Changed;
			}
			quickAccessToolBar.ArrangeAndAdjustLastChildMargin(quickAccessToolBar.ActualWidth);
		}

		/// <summary>
		/// Arranges the content of the control and splits its items into visible and overflowed items.
		/// </summary>
		/// <param name="arrangeBounds">The final area within the parent that this object should use to arrange itself and its children.</param>
		/// <returns>The actual size that is used after the element is arranged in layout.</returns>
		protected override Size ArrangeOverride(Size arrangeBounds)
		{
			ArrangeAndAdjustLastChildMargin(arrangeBounds.Width);
			return base.ArrangeOverride(arrangeBounds);
		}

		/// <summary>
		/// When overridden in a derived class, measures the size in layout required for child elements and determines a size for the <see cref="T:System.Windows.FrameworkElement" />-derived class.
		/// </summary>
		/// <param name="availableSize">The available size that parent elements can give to the child elements.</param>
		/// <returns>The size that this element determines it needs during layout, based on its calculations of child element sizes.</returns>
		protected override Size MeasureOverride(Size availableSize)
		{
			Size result = base.MeasureOverride(availableSize);
			_measuredWidth = result.Width;
			CalculateAutoLastChildMargin();
			result.Width = ArrangeAndAdjustLastChildMargin(availableSize.Width).Width;
			return result;
		}
	}
}

using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;
using Microsoft.Windows.Controls;
using System.Diagnostics.CodeAnalysis;

#pragma warning disable 1591

namespace QuaneniaSoftware.Windows.Controls.Editors.Interop.DataGrid.Primitives {

	/// <summary>
	/// Represents an abstract base class for a column that edits a <see cref="PartEditBox"/>.
	/// </summary>
	public abstract class DataGridPartEditBoxColumnBase : DataGridBoundColumnBase {
		
		private static Style defaultEditingElementStyle;
		private static Style defaultElementStyle;
		
		// Dependency properties
		public static readonly DependencyProperty CheckBoxVisibilityProperty = PartEditBox.CheckBoxVisibilityProperty.AddOwner(typeof(DataGridPartEditBoxColumnBase), new FrameworkPropertyMetadata(Visibility.Collapsed, DataGridBoundColumnBase.OnNotifyablePropertyValueChanged));
		public static readonly DependencyProperty DropDownButtonVisibilityProperty = PartEditBox.DropDownButtonVisibilityProperty.AddOwner(typeof(DataGridPartEditBoxColumnBase), new FrameworkPropertyMetadata(Visibility.Collapsed, DataGridBoundColumnBase.OnNotifyablePropertyValueChanged));
		public static readonly DependencyProperty MaxDropDownHeightProperty = PartEditBox.MaxDropDownHeightProperty.AddOwner(typeof(DataGridPartEditBoxColumnBase), new FrameworkPropertyMetadata(SystemParameters.PrimaryScreenHeight / 3, DataGridBoundColumnBase.OnNotifyablePropertyValueChanged));
		public static readonly DependencyProperty MaxDropDownWidthProperty = PartEditBox.MaxDropDownWidthProperty.AddOwner(typeof(DataGridPartEditBoxColumnBase), new FrameworkPropertyMetadata(Double.NaN, DataGridBoundColumnBase.OnNotifyablePropertyValueChanged));
		public static readonly DependencyProperty MinDropDownHeightProperty = PartEditBox.MinDropDownHeightProperty.AddOwner(typeof(DataGridPartEditBoxColumnBase), new FrameworkPropertyMetadata((double)0, DataGridBoundColumnBase.OnNotifyablePropertyValueChanged));
		public static readonly DependencyProperty MinDropDownWidthProperty = PartEditBox.MinDropDownWidthProperty.AddOwner(typeof(DataGridPartEditBoxColumnBase), new FrameworkPropertyMetadata(Double.NaN, DataGridBoundColumnBase.OnNotifyablePropertyValueChanged));
		public static readonly DependencyProperty SpinBehaviorProperty = PartEditBox.SpinBehaviorProperty.AddOwner(typeof(DataGridPartEditBoxColumnBase), new FrameworkPropertyMetadata(SpinBehavior.None, DataGridBoundColumnBase.OnNotifyablePropertyValueChanged));
		public static readonly DependencyProperty SpinnerVisibilityProperty = PartEditBox.SpinnerVisibilityProperty.AddOwner(typeof(DataGridPartEditBoxColumnBase), new FrameworkPropertyMetadata(Visibility.Collapsed, DataGridBoundColumnBase.OnNotifyablePropertyValueChanged));

		/// <summary>
		/// Initializes the <see cref="DataGridPartEditBoxColumnBase"/> class.
		/// </summary>
		[SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline")]
		static DataGridPartEditBoxColumnBase() {
			DataGridBoundColumn.EditingElementStyleProperty.OverrideMetadata(typeof(DataGridPartEditBoxColumnBase), new FrameworkPropertyMetadata((Style)DefaultEditingElementStyle));
			DataGridBoundColumn.ElementStyleProperty.OverrideMetadata(typeof(DataGridPartEditBoxColumnBase), new FrameworkPropertyMetadata((Style)DefaultElementStyle));
		}

		/// <summary>
		/// Applies standard values to the specified element.
		/// </summary>
		/// <param name="targetElement">The <see cref="FrameworkElement"/> that the standard values are applied to.</param>
		protected override void ApplyStandardValues(FrameworkElement targetElement) {
			if (targetElement is PartEditBox) {
				this.ApplyValue(CheckBoxVisibilityProperty, targetElement, PartEditBox.CheckBoxVisibilityProperty);
				this.ApplyValue(DropDownButtonVisibilityProperty, targetElement, PartEditBox.DropDownButtonVisibilityProperty);
				this.ApplyValue(MaxDropDownHeightProperty, targetElement, PartEditBox.MaxDropDownHeightProperty);
				this.ApplyValue(MaxDropDownWidthProperty, targetElement, PartEditBox.MaxDropDownWidthProperty);
				this.ApplyValue(MinDropDownHeightProperty, targetElement, PartEditBox.MinDropDownHeightProperty);
				this.ApplyValue(MinDropDownWidthProperty, targetElement, PartEditBox.MinDropDownWidthProperty);
				this.ApplyValue(SpinBehaviorProperty, targetElement, PartEditBox.SpinBehaviorProperty);
				this.ApplyValue(SpinnerVisibilityProperty, targetElement, PartEditBox.SpinnerVisibilityProperty);
			}
			
			base.ApplyStandardValues(targetElement);
		}

		/// <summary>
		/// Gets or sets the <see cref="Visibility"/> of the check box in the <see cref="DataGridPartEditBoxColumnBase"/>.
		/// </summary>
		public Visibility CheckBoxVisibility {
			get { return (Visibility)GetValue(CheckBoxVisibilityProperty); }
			set { this.SetValue(CheckBoxVisibilityProperty, value); }
		}

		/// <summary>
		/// Gets the default editing <see cref="Style"/> for <see cref="DataGridPartEditBoxColumnBase"/> cells that are in edit mode.
		/// </summary>
		public static Style DefaultEditingElementStyle {
			get {
				if (defaultEditingElementStyle == null) {
					defaultEditingElementStyle = GenerateBaseStyle(typeof(PartEditBox), true);
					defaultEditingElementStyle.Seal();
				}
				return defaultEditingElementStyle;
			}
		}

		/// <summary>
		/// Gets the default <see cref="Style"/> for <see cref="DataGridPartEditBoxColumnBase"/> cells that are not in edit mode.
		/// </summary>
		public static Style DefaultElementStyle {
			get {
				if (defaultElementStyle == null) {
					defaultElementStyle = GenerateBaseStyle(typeof(PartEditBox), false);
					defaultElementStyle.Seal();
				}
				return defaultElementStyle;
			}
		}

		/// <summary>
		/// Gets or sets the <see cref="Visibility"/> of the drop-down button in the <see cref="DataGridPartEditBoxColumnBase"/>.
		/// </summary>
		public Visibility DropDownButtonVisibility {
			get { return (Visibility)GetValue(DropDownButtonVisibilityProperty); }
			set { this.SetValue(DropDownButtonVisibilityProperty, value); }
		}

		/// <summary>
		/// Generates and returns the base <see cref="Style"/> for a <see cref="DataGridPartEditBoxColumnBase"/> cell.
		/// </summary>
		/// <param name="targetType">The target <see cref="Type"/> for the <see cref="Style"/>.</param>
		/// <param name="isEditing">Whether the column is in edit mode.</param>
		/// <returns>The generated <see cref="Style"/>.</returns>
		protected static Style GenerateBaseStyle(Type targetType, bool isEditing) {
			Style result = new Style(targetType);
			result.Setters.Add(new Setter(Control.BorderThicknessProperty, new Thickness(0)));
			result.Setters.Add(new Setter(Control.PaddingProperty, new Thickness(0)));
			result.Setters.Add(new Setter(FrameworkElement.MarginProperty, new Thickness(0)));
			result.Setters.Add(new Setter(PartEditBox.DropDownButtonMarginProperty, new Thickness(0)));
			result.Setters.Add(new Setter(Control.ForegroundProperty, new Binding("") { RelativeSource = new RelativeSource() { AncestorType = typeof(DataGridCell) } }));
			if (!isEditing) {
				result.Setters.Add(new Setter(Control.BackgroundProperty, Brushes.Transparent));
				result.Setters.Add(new Setter(PartEditBox.IsDropDownButtonTransparencyModeEnabledProperty, true));
				result.Setters.Add(new Setter(UIElement.IsHitTestVisibleProperty, false));
				result.Setters.Add(new Setter(UIElement.FocusableProperty, false));
			}
			return result;
		}

		/// <summary>
		/// Generates the <see cref="PartEditBox"/> that is used for a particular <see cref="DataGridCell"/>.
		/// </summary>
		/// <param name="isEditing">Whether the element is used in edit mode.</param>
		/// <param name="cell">The <see cref="DataGridCell"/> that hosts the element.</param>
		/// <returns>The generated <see cref="PartEditBox"/>.</returns>
		protected abstract PartEditBox GenerateEditBox(bool isEditing, DataGridCell cell);
		
		/// <summary>
		/// Generates or fetches the visual element that is used when displaying the current value
		/// of the <see cref="DataGridColumn"/> for a particular <see cref="DataGridCell"/> during edit mode.
		/// </summary>
		/// <param name="cell">A <see cref="DataGridCell"/> that is used to locate the element being used for a particular column in the display row.</param>
		/// <param name="dataItem">The item from the <see cref="ItemsControl.ItemsSource"/> that is being edited.</param>
		/// <returns>A new element that is bound to the column's data.</returns>
		protected override FrameworkElement GenerateEditingElement(DataGridCell cell, object dataItem) {
			return this.GenerateEditBox(true, cell);
		}

		/// <summary>
		/// Generates or fetches the visual element that is used when displaying the current cell value of the <see cref="DataGridColumn"/> for a particular <see cref="DataGridCell"/>.
		/// </summary>
		/// <param name="cell">A <see cref="DataGridCell"/> that is used to locate the element being used for a particular column in the display row.</param>
		/// <param name="dataItem">The item from the <see cref="ItemsControl.ItemsSource"/> that is being rendered.</param>
		/// <returns>A new element that is bound to the column's data.</returns>
		protected override FrameworkElement GenerateElement(DataGridCell cell, object dataItem) {
			return this.GenerateEditBox(false, cell);
		}

		/// <summary>
		/// Gets the current value of the specified <see cref="PartEditBox"/>.
		/// </summary>
		/// <param name="editBox">The <see cref="PartEditBox"/> whose value is returned.</param>
		/// <returns>The current value of the <see cref="PartEditBox"/>.</returns>
		protected abstract object GetEditBoxValue(PartEditBox editBox);

		/// <summary>
		/// Gets or sets the maximum height of the column's <see cref="PartEditBox"/> drop-down list.
		/// </summary>
		public double MaxDropDownHeight {
			get { return (double)GetValue(MaxDropDownHeightProperty) ; }
			set { this.SetValue(MaxDropDownHeightProperty, value); }
		}

		/// <summary>
		/// Gets or sets the maximum width of the column's <see cref="PartEditBox"/> drop-down list.
		/// </summary>
		public double MaxDropDownWidth {
			get { return (double)GetValue(MaxDropDownWidthProperty) ; }
			set { this.SetValue(MaxDropDownWidthProperty, value); }
		}

		/// <summary>
		/// Gets or sets the minimum height of the column's <see cref="PartEditBox"/> drop-down list.
		/// </summary>
		public double MinDropDownHeight {
			get { return (double)GetValue(MinDropDownHeightProperty) ; }
			set { this.SetValue(MinDropDownHeightProperty, value); }
		}

		/// <summary>
		/// Gets or sets the minimum width of the column's <see cref="PartEditBox"/> drop-down list.
		/// </summary>
		public double MinDropDownWidth {
			get { return (double)GetValue(MinDropDownWidthProperty) ; }
			set { this.SetValue(MinDropDownWidthProperty, value); }
		}
		
		/// <summary>
		/// Prepares the actual <see cref="DataGridPartEditBoxColumnBase"/> cell for editing.
		/// </summary>
		/// <param name="editingElement">The <see cref="FrameworkElement"/> hosting the editing <see cref="PartEditBox"/>.</param>
		/// <param name="editingEventArgs">A <see cref="RoutedEventArgs"/> that raised the edit action (can be <c>null</c>).</param>
		/// <returns>An unedited value of the <see cref="DataGridPartEditBoxColumnBase"/> cell.</returns>
		protected override object PrepareCellForEdit(FrameworkElement editingElement, RoutedEventArgs editingEventArgs) {
			object result = null;
			PartEditBox editBox = editingElement as PartEditBox;
			if (editBox != null) {

				// Focus the EditBox
				editBox.Focus();

				// Get the original value of the editBox
				result = this.GetEditBoxValue(editBox);

				// Try to check the PartEditBox's ToggleButton part if the edit was mouse-driven
				MouseButtonEventArgs mouseEditingEventArgs = editingEventArgs as MouseButtonEventArgs;
				if ((mouseEditingEventArgs != null) && DataGridBoundColumnBase.IsMouseLeftButtonDown(mouseEditingEventArgs)) {

					// Locate the ToggleButton part
					ToggleButton toggleButton = null;
					HitTestFilterCallback filterCallback = (filterHitTestResult) => {
						FrameworkElement filterHitTestResultElement = filterHitTestResult as FrameworkElement;
						if ((filterHitTestResultElement != null) && filterHitTestResultElement.IsVisible && (filterHitTestResult is ToggleButton)) {
							toggleButton = filterHitTestResult as ToggleButton;
							return HitTestFilterBehavior.Stop;
						}
						return HitTestFilterBehavior.Continue;
					};
					HitTestResultCallback resultCallback = (result2) => HitTestResultBehavior.Stop;
					VisualTreeHelper.HitTest(editBox, filterCallback, resultCallback, new PointHitTestParameters(mouseEditingEventArgs.GetPosition(editBox)));
					if (toggleButton != null) {
						toggleButton.IsChecked = !((toggleButton.IsChecked != null) && (bool)toggleButton.IsChecked);
						return result;
					}

				}
			}

			return result;
		}

		/// <summary>
		/// Gets or sets the spin behavior of the column's <see cref="PartEditBox"/>.
		/// </summary>
		public SpinBehavior SpinBehavior {
			get { return (SpinBehavior)GetValue(SpinBehaviorProperty); }
			set { this.SetValue(SpinBehaviorProperty, value); }
		}

		/// <summary>
		/// Gets or sets the <see cref="Visibility"/> of the spin buttons in the <see cref="DataGridPartEditBoxColumnBase"/>.
		/// </summary>
		public Visibility SpinnerVisibility {
			get { return (Visibility)GetValue(SpinnerVisibilityProperty); }
			set { this.SetValue(SpinnerVisibilityProperty, value); }
		}
	}
}

using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Data;
using System.Windows.Input;
using QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.Controls {
	/// <summary>
	/// Represents a radio button that can be toggled.
	/// </summary>
	public class RadioButton : ButtonBase {

		/// <summary>
		/// Identifies the <see cref="IsThreeState"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty IsThreeStateProperty = DependencyProperty.Register(
			"IsThreeState",
			typeof(bool),
			typeof(RadioButton),
			new FrameworkPropertyMetadata(false)
		);

		object reusableCheckableCommandParameter;

		/// <summary>
		/// Initializes the <see cref="RadioButton"/> class.
		/// </summary>
		[SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline")]
		static RadioButton() {
			FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(RadioButton), new FrameworkPropertyMetadata(typeof(RadioButton)));
			QuaneniaSoftware.Windows.Controls.Ribbon.UI.CloneService.CanCloneToQuickAccessToolBarProperty.OverrideMetadata(typeof(RadioButton), new FrameworkPropertyMetadata(true));
			KeyboardNavigation.AcceptsReturnProperty.OverrideMetadata(typeof(RadioButton), new FrameworkPropertyMetadata(false));
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="RadioButton"/> class.
		/// </summary>
		public RadioButton() : base() {
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="RadioButton"/> class.
		/// </summary>
		/// <param name="command">The command associated with the menu item.</param>
		public RadioButton(ICommand command) : this() {
			this.Command = command;
		}

		/// <summary>
		/// Applies a <see cref="Style"/> to the specified element based on the <see cref="ControlContext"/> of this button.
		/// </summary>
		private void ApplyStyle() {
			if (!DesignerProperties.GetIsInDesignMode(this))
				return;

			switch (this.Context) {
				case ControlContext.MenuItem:
					Ribbon.SetValue(this, FrameworkElement.StyleProperty, (Style)this.FindResource(new ComponentResourceKey(typeof(Ribbon), ((this.VariantSize == VariantSize.Large) ? "RadioButtonLargeMenuItemStyleKey" : "RadioButtonSmallMenuItemStyleKey"))));
					break;
				default:
					BindingOperations.ClearBinding(this, FrameworkElement.StyleProperty);
					break;
			}
		}

		/// <summary>
		/// Coerces the <see cref="ButtonBase.CommandParameter"/> value to work properly when performing actions using this element.
		/// </summary>
		/// <param name="obj">The <see cref="DependencyObject"/> being targeted.</param>
		/// <param name="value">The original <see cref="ButtonBase.CommandParameter"/> value to coerce.</param>
		/// <returns>The coerced <see cref="ButtonBase.CommandParameter"/> value.</returns>
		protected override object CoerceCommandParameter(DependencyObject obj, object value) {
			if ((value == null) && (this.Command != null)) {
				if (this.reusableCheckableCommandParameter == null)
					this.reusableCheckableCommandParameter = new QuaneniaSoftware.Windows.Controls.Ribbon.Input.CheckableCommandParameter();
				return this.reusableCheckableCommandParameter;
			}
			return value;
		}

		/// <summary>
		/// Gets or sets a value indicating whether the <see cref="RadioButton"/> can toggle between three states.
		/// </summary>
		public bool IsThreeState {
			get { return (bool)this.GetValue(RadioButton.IsThreeStateProperty); }
			set { this.SetValue(RadioButton.IsThreeStateProperty, value); }
		}

		/// <summary>
		/// Called when the click action occurs on this element.
		/// </summary>
		/// <param name="e">A <see cref="ExecuteRoutedEventArgs"/> specifying routed event information related to this event.</param>
		protected override void OnClick(ExecuteRoutedEventArgs e) {
			this.OnToggle();
			base.OnClick(e);
		}

		/// <summary>
		/// Called when the <see cref="ButtonBase.Context"/> property value changes.
		/// </summary>
		/// <param name="oldContext">A <see cref="ControlContext"/> that contains the old value.</param>
		/// <param name="newContext">A <see cref="ControlContext"/> that contains the new value.</param>
		protected override void OnContextChanged(ControlContext oldContext, ControlContext newContext) {
			base.OnContextChanged(oldContext, newContext);
			this.ApplyStyle();
		}

		/// <summary>
		/// Called when the KeyTip that targets this element was accessed.
		/// </summary>
		/// <param name="keyTipAccessText">The full string typed to access this element.</param>
		/// <returns>
		/// true if the access operation was handled; otherwise, false.
		/// </returns>
		protected override bool OnKeyTipAccessed(string keyTipAccessText) {
			this.RaiseClickEvent(new ExecuteRoutedEventArgs(ExecuteReason.KeyTip));
			return true;
		}

		/// <summary>
		/// Provides the behavior for the Toggle operation.
		/// </summary>
		protected internal virtual void OnToggle() {
			this.IsChecked = this.IsChecked == true ? (this.IsThreeState ? new bool?() : new bool?(false)) : new bool?(this.IsChecked.HasValue);
		}

		/// <summary>
		/// Called when the <see cref="ButtonBase.VariantSize"/> property value changes.
		/// </summary>
		/// <param name="oldVariantSize">The old <see cref="QuaneniaSoftware.Windows.Controls.Ribbon.Controls.VariantSize"/>.</param>
		/// <param name="newVariantSize">The new <see cref="QuaneniaSoftware.Windows.Controls.Ribbon.Controls.VariantSize"/>.</param>
		protected override void OnVariantSizeChanged(VariantSize oldVariantSize, VariantSize newVariantSize) {
			base.OnVariantSizeChanged(oldVariantSize, newVariantSize);
			this.ApplyStyle();
		}

	}
}

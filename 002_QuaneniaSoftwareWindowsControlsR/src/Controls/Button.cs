using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Data;
using System.Windows.Input;
using QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.Controls {
	/// <summary>
	/// Represents a button.
	/// </summary>
	public class Button : ButtonBase {

		object reusableCheckableCommandParameter;

		/// <summary>
		/// Initializes the <see cref="Button"/> class.
		/// </summary>
		[SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline")]
		static Button() {
			FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(Button), new FrameworkPropertyMetadata(typeof(Button)));
			QuaneniaSoftware.Windows.Controls.Ribbon.UI.CloneService.CanCloneToQuickAccessToolBarProperty.OverrideMetadata(typeof(Button), new FrameworkPropertyMetadata(true));
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="Button"/> class.
		/// </summary>
		public Button() : base() {
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="Button"/> class.
		/// </summary>
		/// <param name="command">The command associated with the menu item.</param>
		public Button(ICommand command) : this() {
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
					Ribbon.SetValue(this, Button.StyleProperty, (Style)this.FindResource(new ComponentResourceKey(typeof(Ribbon), ((this.VariantSize == VariantSize.Large) ? "ButtonLargeMenuItemStyleKey" : "ButtonSmallMenuItemStyleKey"))));
					break;
				case ControlContext.StatusBarItem:
					Ribbon.SetValue(this, Button.StyleProperty, (Style)this.FindResource(new ComponentResourceKey(typeof(Ribbon), "ButtonSmallStatusBarItemStyleKey")));
					break;
				default:
					if (this.VariantSize == VariantSize.Large)
						Ribbon.SetValue(this, Button.StyleProperty, (Style)this.FindResource(new ComponentResourceKey(typeof(Ribbon), "ButtonLargeToolBarItemStyleKey")));
					else if (this.VariantSize == VariantSize.Small)
						Ribbon.SetValue(this, Button.StyleProperty, (Style)this.FindResource(new ComponentResourceKey(typeof(Ribbon), "ButtonSmallToolBarItemStyleKey")));
					else
						BindingOperations.ClearBinding(this, Button.StyleProperty);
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

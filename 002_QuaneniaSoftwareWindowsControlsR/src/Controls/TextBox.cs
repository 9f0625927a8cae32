/*
 * Ribbon text box that turns committed text into command runs. Pressing Enter, leaving the box
 * with changed text, or a SetText call that changes the text raises a click. OnClick copies the
 * text into an IValueCommandParameter before the command runs. UpdateCanExecute writes a handled
 * UpdatedValue back into Text. _originalText holds the last committed text: every trigger compares
 * against it, and Escape restores it.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Windows;
using System.Windows.Input;
using QuaneniaSoftware.Windows.Controls.Ribbon.Input;
using QuaneniaSoftware.Windows.Controls.Ribbon.Internal;
using QuaneniaSoftware.Windows.Controls.Ribbon.UI;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.Controls {
	/// <summary>
	/// Represents a text box used for keyboard input.
	/// </summary>
	[TemplatePart(Name = "PART_TextBox", Type = typeof(System.Windows.Controls.TextBox))]
	[TemplatePart(Name = "PART_Panel", Type = typeof(System.Windows.Controls.Panel))]
	[TemplatePart(Name = "PART_Popup", Type = typeof(System.Windows.Controls.ContentControl))]
	[TemplatePart(Name = "PART_PseudoShadow", Type = typeof(FrameworkElement))]
	[TemplatePart(Name = "PART_Shadow", Type = typeof(FrameworkElement))]
	public class TextBox : QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives.TextBoxBase {

		// Fields
		private object _defaultCommandParameter;
		/// <summary>
		/// Baseline text, set on focus and on each commit, used to detect edits and to revert them.
		/// </summary>
		private string _originalText;
		
		[SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline")]
		static TextBox() {
			FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(TextBox), new FrameworkPropertyMetadata(typeof(TextBox)));
			CloneService.CanCloneToQuickAccessToolBarProperty.OverrideMetadata(typeof(TextBox), new FrameworkPropertyMetadata(true));
		}

		/// <summary>
		/// Initializes a new instance of the TextBox class.
		/// </summary>
		public TextBox()
			: base() {
		}

		/// <summary>
		/// Initializes a new instance of the TextBox class.
		/// </summary>
		/// <param name="command">The command to execute.</param>
		public TextBox(ICommand command)
			: this() {
			this.Command = command;
		}

		/// <inheritdoc/>
		protected override object CoerceCommandParameter(DependencyObject obj, object value) {

			// Don't allow setting it to null, since this will break IValueCommandParameter logic
			if ((value == null) && (this.Command != null))
				value = (_defaultCommandParameter == null ? _defaultCommandParameter = new StringValueCommandParameter() : _defaultCommandParameter);

			// With a command set, a null parameter is replaced by one StringValueCommandParameter,
			// created once and reused on later coercions.
			return value;
		}

		/// <inheritdoc/>
		protected override void OnClick(ExecuteRoutedEventArgs e) {
			// Value and UpdatedValue both start as the current text, so the command sees what was
			// typed, and UpdatedValue stays unchanged unless a handler alters it.
			var parameter = this.CommandParameter as IValueCommandParameter;
			if (parameter != null) {
				parameter.Value = this.Text;
				parameter.UpdatedValue = parameter.Value;
			}

			base.OnClick(e);

			if (this.IsKeyboardFocusWithin)
				Ribbon.CloseMergedQuickAccessPopups(this, false);
		}

		/// <inheritdoc/>
		protected override void OnGotKeyboardFocus(KeyboardFocusChangedEventArgs e) {
			base.OnGotKeyboardFocus(e);
			// Text on entry becomes the baseline for Escape and for the lost-focus check.
			_originalText = this.Text;
		}

		/// <inheritdoc/>
		protected override void OnKeyDown(KeyEventArgs e) {
			base.OnKeyDown(e);
			if (!e.Handled) {
				if (e.Key == Key.Return) {
					// The baseline is updated before the click, so a later focus loss with the
					// same text raises no second click.
					_originalText = this.Text;
					this.RaiseClickEvent(new ExecuteRoutedEventArgs(ExecuteReason.Keyboard));
				}
				else if (e.Key == Key.Escape) {
					// Example: focus with "10", type "25", press Escape, and the text becomes "10"
					// again. When the text is unchanged, Escape stays unhandled.
					if (_originalText != this.Text) {
						this.Text = _originalText;
						this.SelectAll();
						e.Handled = true;
						return;
					}
				}
			}
		}

		/// <inheritdoc/>
		protected override void OnLostKeyboardFocus(KeyboardFocusChangedEventArgs e) {
			base.OnLostKeyboardFocus(e);
			// Example: focus with "10", type "25", tab away, and a LostKeyboardFocus click is
			// raised. Pressing Enter first means no click is raised here.
			if (_originalText != this.Text) {
				_originalText = this.Text;
				this.RaiseClickEvent(new ExecuteRoutedEventArgs(ExecuteReason.LostKeyboardFocus));
			}
		}

		/// <inheritdoc/>
		protected internal override void SetText(string text) {
			base.SetText(text);

			// A programmatic set raises a click only when the text differs from the baseline.
			if (_originalText != this.Text) {
				_originalText = this.Text;
				this.RaiseClickEvent(new ExecuteRoutedEventArgs(ExecuteReason.Keyboard));
			}
		}

		/// <inheritdoc/>
		protected override void UpdateCanExecute() {
			if (this.Command != null) {
				// Enabled state follows the command's CanExecute; without a command, IsEnabled is
				// left alone.
				this.IsEnabled = RibbonCommand.CanExecute(this);
			}

			var valueParameter = this.CommandParameter as IValueCommandParameter;
			// A handled UpdatedValue is shown as text in the current culture, and Handled is reset
			// so it is applied once.
			if ((valueParameter != null) && (valueParameter.Handled)) {
				this.Text = System.Convert.ToString(valueParameter.UpdatedValue, CultureInfo.CurrentCulture);
				valueParameter.Handled = false;
			}
		}
	}
}

using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Automation;
using System.Windows.Automation.Peers;
using System.Windows.Automation.Provider;
using System.Windows.Input;
using QuaneniaSoftware.Windows.Controls.Ribbon.Controls;
using QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives;
using QuaneniaSoftware.Windows.Controls.Ribbon.Input;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.Automation.Peers {
	/// <summary>
	/// Exposes the type and name information of a <see cref="Ribbon"/> so that automation clients can understand its purpose or how it works with the UI.
	/// </summary>
	/// <remarks>
	/// Users of the Microsoft UI Automation mechanism who do not own the control should generally use the <see cref="AutomationPeer"/> properties and methods rather than working directly with the individual UI Automation patterns or properties. 
	/// Control authors can implement <see cref="AutomationPeer"/> methods as needed to support consumption by automation mechanisms, and to ensure that this control works properly with UI Automation.
	/// </remarks>
	public partial class RibbonControlAutomationPeer : FrameworkElementAutomationPeer, IExpandCollapseProvider, IInvokeProvider, IToggleProvider {

		/// <summary>
		/// Fixed at construction; subclasses pass their own type, while the public constructor
		/// reports Custom.
		/// </summary>
		private AutomationControlType controlType;

		/// <summary>
		/// Initializes a new instance of the <see cref="RibbonControlAutomationPeer"/> class.
		/// </summary>
		/// <param name="owner">The owner for this automation peer.</param>
		public RibbonControlAutomationPeer(FrameworkElement owner)
			: this(owner, AutomationControlType.Custom) {
		}

		internal RibbonControlAutomationPeer(FrameworkElement owner, AutomationControlType controlType)
			: base(owner) {
			this.controlType = controlType;
		}

		/// <summary>
		/// Contracts the element represented by the automation peer and makes vertical content smaller by changing the visual state.
		/// </summary>
		/// <exception cref="ElementNotEnabledException">The control is not enabled.</exception>
		public void Collapse() {
			// Every pattern action checks IsEnabled first, so a disabled control throws
			// ElementNotEnabledException whatever its owner type is.
			if (this.IsEnabled()) {
				// Closing only clears IsPopupOpen; collapsing a popup that is already closed sets
				// the same value again and does not throw.
				if (this.Owner is PopupButton popupButton) {
					popupButton.IsPopupOpen = false;
				}
				else if (this.Owner is SplitButton splitButton) {
					// A split button whose popup part is disabled is reported as not enabled, even
					// though the control as a whole is enabled.
					if (splitButton.IsPopupButtonEnabled) {
						splitButton.IsPopupOpen = false;
					}
					else
						throw new ElementNotEnabledException();
				}
				else
					throw new InvalidOperationException();
			}
			else
				throw new ElementNotEnabledException();
		}

		/// <summary>
		/// Expands the element represented by the automation peer and displays all content.
		/// </summary>
		/// <exception cref="ElementNotEnabledException">The control is not enabled.</exception>
		public void Expand() {
			// Mirrors Collapse: the same owner checks and exceptions apply, with IsPopupOpen set
			// to true instead of false.
			if (this.IsEnabled()) {
				if (this.Owner is PopupButton popupButton) {
					popupButton.IsPopupOpen = true;
				}
				else if (this.Owner is SplitButton splitButton) {
					if (splitButton.IsPopupButtonEnabled) {
						splitButton.IsPopupOpen = true;
					}
					else
						throw new ElementNotEnabledException();
				}
				else
					throw new InvalidOperationException();
			}
			else
				throw new ElementNotEnabledException();
		}

		/// <summary>
		/// Gets a value that indicates the state, expanded or collapsed, of the control.
		/// </summary>
		/// <value></value>
		/// <returns>The current state of the control; if the element represented by the <see cref="AutomationPeer"/> is not capable of expanding or collapsing, it is <see cref="ExpandCollapseState.Collapsed"/> (default).</returns>
		public ExpandCollapseState ExpandCollapseState {
			// Any owner that is neither a PopupButton nor a SplitButton always reads as Collapsed,
			// matching GetPattern, which offers ExpandCollapse only for those two types.
			get {
				if (this.Owner is PopupButton popupButton)
					return popupButton.IsPopupOpen ? ExpandCollapseState.Expanded : ExpandCollapseState.Collapsed;
				else if (this.Owner is SplitButton splitButton)
					return splitButton.IsPopupOpen ? ExpandCollapseState.Expanded : ExpandCollapseState.Collapsed;
				else
					return ExpandCollapseState.Collapsed;
			}
		}

		/// <summary>
		/// Sends a request to activate a control and initiate its single, unambiguous action.
		/// </summary>
		/// <exception cref="ElementNotEnabledException">The control is not enabled.</exception>
		public void Invoke() {
			// Invoke is offered for every owner, but only a ControlBase owner acts on it; for
			// other owners the call returns without doing anything.
			if (this.IsEnabled()) {
				if (this.Owner is ControlBase controlBase) {
					// The click is tagged as a keyboard execution, so handlers treat automation
					// like a key press rather than a mouse click.
					controlBase.RaiseClickEvent(new ExecuteRoutedEventArgs(ExecuteReason.Keyboard));
				}
			}
			else
				throw new ElementNotEnabledException();
		}

		/// <summary>
		/// Cycles through the toggle states of the control.
		/// </summary>
		/// <exception cref="ElementNotEnabledException">The control is not enabled.</exception>
		public void Toggle() {
			if (this.IsEnabled()) {
				// Toggling raises the same click as Invoke; the owner's own click handling decides
				// the next checked state.
				if (this.Owner is ButtonBase buttonBase)
					buttonBase.RaiseClickEvent(new ExecuteRoutedEventArgs(ExecuteReason.Keyboard));
			}
			else
				throw new ElementNotEnabledException();
		}

		/// <summary>
		/// Gets a value that specifies the toggle state of the control.
		/// </summary>
		/// <value></value>
		/// <returns>A value of the enumeration. The default is <see cref="ToggleState.Indeterminate"/>.</returns>
		public ToggleState ToggleState {
			get {
				// Only owners that GetPattern exposes as Toggle report a real state; any other
				// ButtonBase reads as Indeterminate even when IsChecked has a value.
				if (this.Owner is ButtonBase buttonBase) {
					bool? isChecked = buttonBase.IsChecked;
					ICheckableCommandParameter checkableParameter = buttonBase.CommandParameter as ICheckableCommandParameter;
					if (this.Owner is CheckBox checkBox)
						return ToToggleState(isChecked);
					else if (this.Owner is RadioButton radioButton)
						return ToToggleState(isChecked);
					else if (checkableParameter != null)
						return ToToggleState(isChecked);
				}

				return ToggleState.Indeterminate;
			}
		}

		/// <summary>
		/// Maps a null value to Indeterminate, so three-state check boxes keep their third state,
		/// and maps true and false to On and Off.
		/// </summary>
		private static ToggleState ToToggleState(bool? value) {
			if (value.HasValue)
				return value.GetValueOrDefault() ? ToggleState.On : ToggleState.Off;
			else
				return ToggleState.Indeterminate;
		}

		[MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal void RaiseExpandCollapseStateChangedEvent(bool isExpanded, bool wasExpanded) {
			// Raises nothing when the state is unchanged, so clients receive only real
			// transitions.
			if (isExpanded != wasExpanded)
				this.RaisePropertyChangedEvent(ExpandCollapsePatternIdentifiers.ExpandCollapseStateProperty, ((wasExpanded ? ExpandCollapseState.Expanded : ExpandCollapseState.Collapsed)), ((isExpanded ? ExpandCollapseState.Expanded : ExpandCollapseState.Collapsed)));
		}

		[MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal void RaiseToggleStateChangedEvent(bool? isChecked, bool? wasChecked) {
			// Treats two nulls as equal and a null versus false as different. For example, null to
			// false raises Indeterminate to Off, while false to false raises nothing.
			if (!((isChecked.HasValue == wasChecked.HasValue) && (isChecked.GetValueOrDefault() == wasChecked.GetValueOrDefault())))
				this.RaisePropertyChangedEvent(TogglePatternIdentifiers.ToggleStateProperty, ToToggleState(wasChecked), ToToggleState(isChecked));
		}

		/// <summary>
		/// Gets the <see cref="AutomationControlType"/> for the element associated with this <see cref="AutomationPeer"/>.
		/// </summary>
		/// <returns>The <see cref="AutomationControlType"/>.</returns>
		protected override AutomationControlType GetAutomationControlTypeCore() {
			return this.controlType;
		}

		/// <summary>
		/// Gets the automation id of the <see cref="AutomationPeer"/>.
		/// </summary>
		/// <returns>The automation id of the <see cref="AutomationPeer"/></returns>.
		protected override string GetAutomationIdCore() {
			string automationId = base.GetAutomationIdCore();
			// An explicitly set automation id wins; otherwise the name of a routed command becomes
			// the id, so automation clients can find the control by its command.
			if (string.IsNullOrEmpty(automationId)) {
				if (this.Owner is ICommandSource commandSource) {
					if (commandSource.Command is RoutedCommand routedCommand) {
						automationId = routedCommand.Name;
					}
				}
			}

			// Never returns null; a control with no id and no routed command gets an empty string.
			return automationId ?? string.Empty;
		}

		/// <summary>
		/// Gets the control type name for the owner instance.
		/// </summary>
		/// <returns>Returns the owner type name.</returns>
		protected override string GetClassNameCore() {
			// Reports the runtime type, so a subclass of a ribbon control shows its own class
			// name.
			return this.Owner.GetType().Name;
		}

		/// <summary>
		/// Gets the name of the control.
		/// </summary>
		/// <returns>The name of the control.</returns>
		protected override string GetNameCore() {
			string name = base.GetNameCore();
			// A label is used only when no automation name is set.
			if (string.IsNullOrEmpty(name)) {
				if (this.Owner is ILabelProvider labelProvider) {
					string label = labelProvider.Label;
					if (label != null)
						return label;
				}
			}

			// This step runs whenever no label was returned, so a non-empty RoutedUICommand text
			// replaces even an explicitly set automation name.
			if (this.Owner is ICommandSource commandSource) {
				if (commandSource.Command is RoutedUICommand routedCommand) {
					if (!string.IsNullOrEmpty(routedCommand.Text))
						name = routedCommand.Text;
				}
			}

			return name;
		}

		/// <summary>
		/// Gets the control pattern that is associated with the specified <see cref="PatternInterface"/>.
		/// </summary>
		/// <param name="patternInterface">A value from the <see cref="PatternInterface"/> enumeration.</param>
		/// <returns>The object that supports the specified pattern, or null.</returns>
		public override object GetPattern(PatternInterface patternInterface) {
			switch (patternInterface) {
				case PatternInterface.ExpandCollapse:
					// ExpandCollapse is offered only for owners that Expand and Collapse can
					// actually drive; for other owners the request falls through to the base peer.
					if ((this.Owner is PopupButton) || (this.Owner is SplitButton))
						return this;
					break;
				case PatternInterface.Invoke:
					return this;
				case PatternInterface.Toggle:
					// A ButtonBase is toggleable only when its command parameter is checkable;
					// check boxes and radio buttons always are.
					if ((this.Owner is ButtonBase buttonBase) && buttonBase.CommandParameter is ICheckableCommandParameter)
						return this;
					if ((this.Owner is CheckBox) || (this.Owner is RadioButton))
						return this;
					break;
			}

			return base.GetPattern(patternInterface);
		}

	}
}

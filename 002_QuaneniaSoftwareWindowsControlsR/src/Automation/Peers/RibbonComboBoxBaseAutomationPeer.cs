namespace QuaneniaSoftware.Windows.Controls.Ribbon.Automation.Peers {
	using System;
	using System.Windows.Automation;
	using System.Windows.Automation.Peers;
	using System.Windows.Automation.Provider;
	using Controls;
	using Controls.Primitives;
	using System.Windows.Input;

	/// <summary>
	/// Exposes <see cref="ComboBoxBase" /> types to UI Automation.
	/// </summary>
	public class RibbonComboBoxBaseAutomationPeer : ComboBoxAutomationPeer, IValueProvider {

		/// <summary>
		/// Initializes a new instance of the <see cref="RibbonComboBoxBaseAutomationPeer" /> class.
		/// </summary>
		/// <param name="owner">The object that is associated with this <see cref="ComboBoxAutomationPeer" />.</param>
		public RibbonComboBoxBaseAutomationPeer(ComboBoxBase owner) 
			: base(owner) {
		}

		#region IValueProvider Members

		/// <summary>
		/// Sets the value of the element.
		/// </summary>
		/// <param name="value">The value to set.</param>
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes")]
		void IValueProvider.SetValue(string value) {
			// Ensure the owning element is enabled
			if (!this.IsEnabled())
				throw new ElementNotEnabledException();
			ComboBoxBase ownerControl = (ComboBoxBase)this.Owner;

			// Ensure the owning control is editable
			if (ownerControl.IsReadOnly)
				throw new ElementNotEnabledException();

			if (value == null)
				throw new ArgumentNullException("value");

			// Update the editable text
			ownerControl.SetText(value);
		}

		#endregion

		#region GetAutomationIdCore

		/// <summary>Gets the automation ID core.</summary>
		/// <returns>The automation ID core.</returns>
		protected override string GetAutomationIdCore() {
			string baseResult = base.GetAutomationIdCore();
			if (!String.IsNullOrEmpty(baseResult)) 
				return baseResult;

			if (this.Owner is System.Windows.Input.ICommandSource) {
				RoutedCommand command = ((System.Windows.Input.ICommandSource)this.Owner).Command as RoutedCommand;
				if (command != null) {
					string commandName = command.Name;
					if (!String.IsNullOrEmpty(commandName))
						return commandName;
				}
			}
			return baseResult ?? String.Empty;
		}

		#endregion

		#region GetClassNameCore

		/// <summary>Gets the class name core.</summary>
		/// <returns>The class name core.</returns>
		protected override string GetClassNameCore() {
			return this.Owner.GetType().Name;
		}

		#endregion

		#region GetNameCore

		/// <summary>Gets the name core.</summary>
		/// <returns>The name core.</returns>
		protected override string GetNameCore() {
			string baseResult = base.GetNameCore();

			IManagedCommand managedOwner = this.Owner as IManagedCommand;
			if (String.IsNullOrEmpty(baseResult)) {
				if (managedOwner != null && managedOwner.Label != null)
					return managedOwner.Label;
			}

			if (this.Owner is System.Windows.Input.ICommandSource) {
				RoutedUICommand command = ((System.Windows.Input.ICommandSource)this.Owner).Command as RoutedUICommand;
				if (command != null && !String.IsNullOrEmpty(command.Text)) {
					return command.Text;
				}
			}

			return baseResult;
		}
		#endregion

	}
}

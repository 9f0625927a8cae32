namespace QuaneniaSoftware.Windows.Controls.Ribbon.Automation.Peers {
	using System;
	using System.Windows.Automation.Peers;
	using System.Windows.Controls;
	using Controls;
	using System.Windows.Automation;
	using System.Windows.Input;

	/// <summary>Enables UI Automation for <see cref="Ribbon" /> and related controls.</summary>
	public class RibbonItemsControlAutomationPeer : ItemsControlAutomationPeer {
		private AutomationControlType	controlType;

		/// <summary>Initializes a new instance of the <see cref="RibbonItemsControlAutomationPeer" /> class.</summary>
		/// <param name="owner">The object that is associated with this <see cref="RibbonItemsControlAutomationPeer" />.</param>
		public RibbonItemsControlAutomationPeer(ItemsControl owner)
			: this(owner, AutomationControlType.Custom) {
		}

		/// <summary>Initializes a new instance of the <see cref="RibbonItemsControlAutomationPeer" /> class.</summary>
		/// <param name="owner">The object that is associated with this <see cref="RibbonItemsControlAutomationPeer" />.</param>
		/// <param name="controlType">The control type.</param>
		internal RibbonItemsControlAutomationPeer(ItemsControl owner, AutomationControlType controlType)
			: base(owner) {
			this.controlType = controlType;
		}

		/// <summary>
		/// Creates <see cref="System.Windows.Automation.Peers.AutomationPeer" /> instances for child items.
		/// </summary>
		/// <param name="item">A child item of the <see cref="System.Windows.Controls.ItemsControl" /> that is associated with this <see cref="System.Windows.Automation.Peers.ItemsControlAutomationPeer" />.</param>
		/// <returns>An automation peer for control interaction.</returns>
		protected override ItemAutomationPeer CreateItemAutomationPeer(object item) {
			return new RibbonItemAutomationPeer(item, this);
		}

		#region GetAutomationControlTypeCore

		/// <summary>Gets the automation control type core.</summary>
		/// <returns>The automation control type core.</returns>
		protected override AutomationControlType GetAutomationControlTypeCore() {
			return controlType;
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
				if (command != null&&!String.IsNullOrEmpty(command.Text))
					return command.Text;
			}

			return baseResult;
		}

		#endregion

	}
}

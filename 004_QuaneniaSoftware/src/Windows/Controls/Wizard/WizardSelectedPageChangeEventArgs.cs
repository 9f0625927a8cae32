using System;
using System.Diagnostics.CodeAnalysis;
using QuaneniaSoftware.Windows;
using QuaneniaSoftware.Properties.Shared;

namespace QuaneniaSoftware.Windows.Controls.Wizard {
	
	/// <summary>
	/// Provides information about <see cref="WizardPage"/> selection events.
	/// </summary>
	public class WizardSelectedPageChangeEventArgs : CancelRoutedEventArgs {
		
		#region Private Members
		private WizardPage oldSelectedPage;
		private WizardPage newSelectedPage;
		private WizardPageSelectionFlags selectionFlags;
		#endregion

		#region Constructors

		/// <summary>
		/// Initializes a new instance of the <see cref="WizardSelectedPageChangeEventArgs"/> class.
		/// </summary>
		/// <param name="oldSelectedPage">The old selected page.</param>
		/// <param name="newSelectedPage">The new selected page.</param>
		/// <param name="selectionFlags">The selection flags.</param>
		/// <param name="routedEvent">Identifies the routed event.</param>
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726:UsePreferredTerms", MessageId = "Flags")]
		public WizardSelectedPageChangeEventArgs(WizardPage oldSelectedPage, WizardPage newSelectedPage, WizardPageSelectionFlags selectionFlags, System.Windows.RoutedEvent routedEvent) : base(routedEvent) {
			this.oldSelectedPage = oldSelectedPage;
			this.newSelectedPage = newSelectedPage;
			this.selectionFlags = selectionFlags;
		}
		#endregion
		
		#region Public Properties

		/// <summary>
		/// Gets or sets the new selected page.
		/// </summary>
		/// <value>The new selected page.</value>
		public WizardPage NewSelectedPage {
			get { return this.newSelectedPage; }
			set { this.newSelectedPage = value; }
		}
		
		/// <summary>
		/// Gets the old selected page.
		/// </summary>
		/// <value>The old selected page.</value>
		public WizardPage OldSelectedPage {
			get { return this.oldSelectedPage; }
		}
		
		/// <summary>
		/// Gets the selection flags.
		/// </summary>
		/// <value>The selection flags.</value>
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726:UsePreferredTerms", MessageId = "Flags")]
		public WizardPageSelectionFlags SelectionFlags {
			get { return this.selectionFlags; }
		}

		#endregion
		
		#region Overridden Methods

		/// <summary>
		/// Invokes the delegate in a typesafe manner.
		/// </summary>
		/// <param name="genericHandler">The delegate to invoke.</param>
		/// <param name="genericTarget">The object on which to invoke the delegate.</param>
		protected override void InvokeEventHandler(Delegate genericHandler, object genericTarget) {
			((EventHandler<WizardSelectedPageChangeEventArgs>)genericHandler)(genericTarget, this);
		}
		#endregion

	}
	
}

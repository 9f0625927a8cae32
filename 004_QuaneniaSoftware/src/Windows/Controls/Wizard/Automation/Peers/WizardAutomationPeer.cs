using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Reflection;
using System.Windows.Automation;
using System.Windows.Automation.Peers;
using System.Windows.Automation.Provider;

namespace QuaneniaSoftware.Windows.Controls.Wizard.Automation.Peers {
	/// <summary>Exposes a <see cref="WizardButtonContainer"/> to UI automation.</summary>
	public class WizardButtonContainerAutomationPeer : System.Windows.Automation.Peers.FrameworkElementAutomationPeer {
		
		/// <summary>
		/// Initializes a new <see cref="WizardButtonContainerAutomationPeer"/> instance.
		/// </summary>
		/// <param name="owner">The associated <see cref="WizardButtonContainer"/>.</param>
		public WizardButtonContainerAutomationPeer(WizardButtonContainer owner) : base(owner) {
		}

		/// <summary>
		/// Returns the control type for the element associated with this <see cref="WizardButtonContainerAutomationPeer"/>.
		/// </summary>
		/// <returns>The control type for the element associated with this <see cref="WizardButtonContainerAutomationPeer"/>.</returns>
		protected override AutomationControlType GetAutomationControlTypeCore() {
			return AutomationControlType.Pane;
		}
		
		/// <summary>
		/// Returns the class name for this <see cref="WizardButtonContainerAutomationPeer"/>.
		/// </summary>
		/// <returns>The class name for this <see cref="WizardButtonContainerAutomationPeer"/>.</returns>
		protected override string GetClassNameCore() {
			return "ButtonContainer";
		}

		/// <summary>
		/// Returns the string that describes the element that is associated with this <see cref="WizardButtonContainerAutomationPeer"/>.
		/// </summary>
		/// <returns>The string that describes the element that is associated with this <see cref="WizardButtonContainerAutomationPeer"/>.</returns>
		protected override string GetNameCore() {
			string name = base.GetNameCore();
			if (String.IsNullOrEmpty(name))
				name = "Buttons";
			return name;
		}

	}

	/// <summary>Exposes a <see cref="Wizard"/> to UI automation.</summary>
	public class WizardAutomationPeer : System.Windows.Automation.Peers.ItemsControlAutomationPeer, ISelectionProvider {
		
		/// <summary>
		/// Initializes a new <see cref="WizardAutomationPeer"/> instance.
		/// </summary>
		/// <param name="owner">The associated <see cref="Wizard"/>.</param>
		public WizardAutomationPeer(Wizard owner) : base(owner) {
		}

		#region ISelectionProvider Members

		[SuppressMessage("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes")]
		bool ISelectionProvider.CanSelectMultiple {
			get {
				return false;
			}
		}
		
		[SuppressMessage("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes")]
		IRawElementProviderSimple[] ISelectionProvider.GetSelection() {
			var selectedPage = this.Wizard.SelectedPage;
			if (selectedPage == null)
				return null;

			AutomationPeer selectedPeer = null;

			// Ask the item container generator for the peer
			var itemContainerGenerator = this.GetType().InvokeMember("ItemContainerGenerator", BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.GetProperty, null, this, new object[0], System.Globalization.CultureInfo.InvariantCulture);
			if (itemContainerGenerator != null)
				selectedPeer = itemContainerGenerator.GetType().InvokeMember("GenerateInnerPeer", BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.InvokeMethod, null, itemContainerGenerator, new object[] {selectedPage}, System.Globalization.CultureInfo.InvariantCulture) as AutomationPeer;
			
			if (selectedPeer == null)
				return null;

			var itemProvider = this.ProviderFromPeer(selectedPeer);
			return new IRawElementProviderSimple[] { itemProvider };
		}

		[SuppressMessage("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes")]
		bool ISelectionProvider.IsSelectionRequired {
			get {
				return true;
			}
		}

		#endregion

		/// <summary>
		/// Creates an UI automation peer for an item in the <see cref="Wizard"/>.
		/// </summary>
		/// <param name="item">The object to create the peer for.</param>
		/// <returns>The peer for the item.</returns>
		protected override ItemAutomationPeer CreateItemAutomationPeer(object item) {
			return new WizardPageAutomationPeer(item, this);
		}

		/// <summary>
		/// Returns the control type for the element associated with this <see cref="WizardAutomationPeer"/>.
		/// </summary>
		/// <returns>The control type for the element associated with this <see cref="WizardAutomationPeer"/>.</returns>
		protected override AutomationControlType GetAutomationControlTypeCore() {
			return AutomationControlType.Pane;
		}

		/// <summary>
		/// Returns the collection of child elements of the <see cref="WizardAutomationPeer"/>.
		/// </summary>
		/// <returns>A collection of automation peers that represent the children of the associated <see cref="WizardAutomationPeer"/>.</returns>
		[SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists")]
		protected override List<AutomationPeer> GetChildrenCore() {
			List<AutomationPeer> children = base.GetChildrenCore();
			if (children == null)
				children = new List<AutomationPeer>();
			children.Add(UIElementAutomationPeer.CreatePeerForElement(this.Wizard.ButtonContainer));
			return children;
		}

		/// <summary>
		/// Returns the class name for the <see cref="WizardAutomationPeer"/>.
		/// </summary>
		/// <returns>The class name for the <see cref="WizardAutomationPeer"/>.</returns>
		protected override string GetClassNameCore() {
			return "Wizard";
		}

		/// <summary>
		/// Returns the string that describes the element that is associated with the <see cref="WizardAutomationPeer"/>.
		/// </summary>
		/// <returns>The string that describes the element that is associated with the <see cref="WizardAutomationPeer"/>.</returns>
		protected override string GetNameCore() {
			string name = base.GetNameCore();
			if (String.IsNullOrEmpty(name))
				name = "Wizard";
			return name;
		}

		/// <summary>
		/// Called by <see cref="AutomationPeer.GetPattern"/> to get the <see cref="ISelectionProvider"/> implementation from the <see cref="WizardAutomationPeer"/>.
		/// </summary>
		/// <param name="patternInterface">Value of the enumeration.</param>
		/// <returns>The object that supports <see cref="PatternInterface.Selection"/>, if requested; otherwise the result of the base implementation.</returns>
		public override object GetPattern(PatternInterface patternInterface) {
			if (patternInterface == PatternInterface.Selection)
				return this;
			else
				return base.GetPattern(patternInterface);
		}

		/// <summary>
		/// Gets the associated <see cref="Wizard"/>.
		/// </summary>
		/// <value>The associated <see cref="Wizard"/>.</value>
		public Wizard Wizard {
			get {
				return this.Owner as Wizard;
			}
		}

	}

	/// <summary>Exposes a <see cref="WizardPage"/> to UI automation.</summary>
	public class WizardPageAutomationPeer : System.Windows.Automation.Peers.ItemAutomationPeer, ISelectionItemProvider {

		/// <summary>
		/// Initializes a new <see cref="WizardPageAutomationPeer"/> instance.
		/// </summary>
		/// <param name="owner">The associated <see cref="WizardPage"/>.</param>
		/// <param name="wizardAutomationPeer">The <see cref="WizardAutomationPeer"/> that is hosting the <see cref="WizardPageAutomationPeer"/>.</param>
		public WizardPageAutomationPeer(object owner, WizardAutomationPeer wizardAutomationPeer) : base(owner, wizardAutomationPeer) {
		}

		#region ISelectionItemProvider Members

		[SuppressMessage("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes")]
		void ISelectionItemProvider.AddToSelection() {
			if (!this.IsEnabled())
				throw new ElementNotEnabledException();
			if (this.WizardPage.Wizard == null)
				throw new InvalidOperationException();
			if (this.WizardPage.Wizard.SelectedPage != this.WizardPage)
				throw new InvalidOperationException();
		}

		[SuppressMessage("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes")]
		bool ISelectionItemProvider.IsSelected {
			get {
				return this.WizardPage.IsSelected;
			}
		}

		[SuppressMessage("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes")]
		void ISelectionItemProvider.RemoveFromSelection() {
			if (!this.IsEnabled())
				throw new ElementNotEnabledException();
			if (this.WizardPage.Wizard == null)
				throw new InvalidOperationException();
			if (!this.WizardPage.IsSelected)
				throw new InvalidOperationException();

			this.WizardPage.Wizard.SelectedPage = null;
		}

		[SuppressMessage("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes")]
		void ISelectionItemProvider.Select() {
			if (!this.IsEnabled())
				throw new ElementNotEnabledException();
			if (this.WizardPage.Wizard == null)
				throw new InvalidOperationException();

			this.WizardPage.Wizard.SelectedPage = this.WizardPage;
		}

		[SuppressMessage("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes")]
		IRawElementProviderSimple ISelectionItemProvider.SelectionContainer {
			get {
				return this.ProviderFromPeer(this.ItemsControlAutomationPeer);
			}
		}

		#endregion

		internal void OnIsSelectedChanged() {
			this.RaisePropertyChangedEvent(SelectionItemPatternIdentifiers.IsSelectedProperty, !this.WizardPage.IsSelected, this.WizardPage.IsSelected);
		}

		internal void OnIsSelectedChangedEvent() {
			this.RaiseAutomationEvent(AutomationEvents.SelectionItemPatternOnElementSelected);
		}

		/// <summary>
		/// Returns the <see cref="AutomationControlType.Pane"/> that maps to the associated <see cref="FrameworkElement"/>.
		/// </summary>
		/// <returns>The <see cref="AutomationControlType.Pane"/> value that indicates the element that is associated with this automation element.</returns>
		protected override AutomationControlType GetAutomationControlTypeCore() {
			return AutomationControlType.Pane;
		}
		
		/// <summary>
		/// Returns the class name for this <see cref="WizardPageAutomationPeer"/>.
		/// </summary>
		/// <returns>The class name for this <see cref="WizardPageAutomationPeer"/>.</returns>
		protected override string GetClassNameCore() {
			return "WizardPage";
		}

		/// <summary>
		/// Returns the string that describes the element that is associated with this <see cref="WizardPageAutomationPeer"/>.
		/// </summary>
		/// <returns>The string that describes the element that is associated with this <see cref="WizardPageAutomationPeer"/>.</returns>
		protected override string GetNameCore() {
			string name = base.GetNameCore();
			if (String.IsNullOrEmpty(name)) {
				if (this.WizardPage != null)
					name = this.WizardPage.Caption;
			}
			return name;
		}

		/// <summary>
		/// Called by <see cref="AutomationPeer.GetPattern"/> to get the <see cref="ISelectionItemProvider"/> implementation from the <see cref="WizardPageAutomationPeer"/>.
		/// </summary>
		/// <param name="patternInterface">Value of the enumeration.</param>
		/// <returns>The object that supports <see cref="PatternInterface.SelectionItem"/>, if requested; otherwise <see langword="null"/>.</returns>
		public override object GetPattern(PatternInterface patternInterface) {
			if (patternInterface == PatternInterface.SelectionItem)
				return this;
			else
				return null;
		}

		/// <summary>
		/// Gets the associated <see cref="WizardPage"/>.
		/// </summary>
		/// <value>The associated <see cref="WizardPage"/>.</value>
		public WizardPage WizardPage {
			get { return this.Item as WizardPage; }
		}
	}

	/// <summary>Exposes a <see cref="WizardPage"/> wrapper to UI automation.</summary>
	public class WizardPageWrapperAutomationPeer : System.Windows.Automation.Peers.FrameworkElementAutomationPeer {

		/// <summary>
		/// Initializes a new <see cref="WizardPageWrapperAutomationPeer"/> instance.
		/// </summary>
		/// <param name="owner">The associated <see cref="WizardPage"/>.</param>
		public WizardPageWrapperAutomationPeer(WizardPage owner) : base(owner) {
		}

	}
}

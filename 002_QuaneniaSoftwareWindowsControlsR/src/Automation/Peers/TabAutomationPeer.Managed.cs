using System.Collections.Generic;
using System.Windows;
using System.Windows.Automation;
using System.Windows.Automation.Peers;
using QuaneniaSoftware.Windows.Controls.Ribbon.Controls;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.Automation.Peers {
	/// <summary>
	/// Exposes the type and name information of a <see cref="Tab"/> so that automation clients can understand its purpose or how it works with the UI.
	/// </summary>
	/// <remarks>
	/// Users of the Microsoft UI Automation mechanism who do not own the control should generally use the <see cref="AutomationPeer"/> properties and methods rather than working directly with the individual UI Automation patterns or properties. 
	/// Control authors can implement <see cref="AutomationPeer"/> methods as needed to support consumption by automation mechanisms, and to ensure that this control works properly with UI Automation.
	/// </remarks>
	public class TabAutomationPeer : RibbonControlAutomationPeer {

		/// <summary>
		/// Initializes a new instance of the <see cref="TabAutomationPeer"/> class.
		/// </summary>
		/// <param name="owner">The owner for this automation peer.</param>
		public TabAutomationPeer(FrameworkElement owner)
			: base(owner, AutomationControlType.TabItem) {
		}

		/// <summary>
		/// Gets the collection of child elements of the <see cref="AutomationPeer"/> element that are represented by <see cref="AutomationPeer"/> elements.
		/// </summary>
		/// <returns>The collection of child <see cref="AutomationPeer"/> objects.</returns>
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists")]
		protected override System.Collections.Generic.List<AutomationPeer> GetChildrenCore() {
			// The base collects the visual children; the groups are then added from the logical
			// Items collection.
			List<AutomationPeer> children = base.GetChildrenCore();
			Tab tab = this.Owner as Tab;
			if (tab != null) {
				// The base may return null when the tab has no visual children. A list is created
				// only if there are items to add; otherwise null is returned.
				if ((children == null) && (tab.Items.Count > 0))
					children = new List<AutomationPeer>();

				foreach (Group group in tab.Items) {
					// Groups with no peer are skipped. A group that the base has already collected
					// is not added to the list a second time.
					AutomationPeer peer = UIElementAutomationPeer.CreatePeerForElement(group);
					if ((peer != null) && (!children.Contains(peer)))
						children.Add(peer);
				}
			}

			return children;
		}

	}

}

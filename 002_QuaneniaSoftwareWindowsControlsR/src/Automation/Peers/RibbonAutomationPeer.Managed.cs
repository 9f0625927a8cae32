using System.Collections.Generic;
using System.Windows;
using System.Windows.Automation;
using System.Windows.Automation.Peers;
using QuaneniaSoftware.Windows.Controls.Ribbon.Controls;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.Automation.Peers {
	/// <summary>
	/// Exposes the type and name information of a <see cref="Ribbon"/> so that automation clients can understand its purpose or how it works with the UI.
	/// </summary>
	/// <remarks>
	/// Users of the Microsoft UI Automation mechanism who do not own the control should generally use the <see cref="AutomationPeer"/> properties and methods rather than working directly with the individual UI Automation patterns or properties. 
	/// Control authors can implement <see cref="AutomationPeer"/> methods as needed to support consumption by automation mechanisms, and to ensure that this control works properly with UI Automation.
	/// </remarks>
	public class RibbonAutomationPeer : RibbonControlAutomationPeer {

		/// <summary>
		/// Initializes a new instance of the <see cref="RibbonAutomationPeer"/> class.
		/// </summary>
		/// <param name="owner">The owner for this automation peer.</param>
		public RibbonAutomationPeer(FrameworkElement owner)
			: base(owner, AutomationControlType.MenuBar) {
		}

		/// <summary>
		/// Gets the collection of child elements of the <see cref="AutomationPeer"/> element that are represented by <see cref="AutomationPeer"/> elements.
		/// </summary>
		/// <returns>The collection of child <see cref="AutomationPeer"/> objects.</returns>
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists")]
		protected override System.Collections.Generic.List<AutomationPeer> GetChildrenCore() {
			// The ribbon's visual children include its groups, which are already listed under
			// their tabs.
			List<AutomationPeer> children = base.GetChildrenCore();

			if (children != null) {
				// Iterates backwards so that removing an entry does not shift indexes that have
				// not been checked yet.
				for (int index = children.Count - 1; index >= 0; index--) {
					// Only peers of this type whose owner is a Group are removed, so groups appear
					// only as children of their tab and not directly under the ribbon.
					if ((children[index] as RibbonControlAutomationPeer)?.Owner is Group)
						children.RemoveAt(index);
				}
			}

			return children;
		}

	}

}

// Automation peer members that the ribbon's code uses; the ribbon's source lacks them.
using System.Windows.Automation;
using System.Windows.Automation.Peers;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.Automation.Peers {

	/// <summary>The automation peer of an item of a ribbon items control.</summary>
	public class RibbonItemAutomationPeer : ItemAutomationPeer {
		public RibbonItemAutomationPeer(object item, ItemsControlAutomationPeer itemsControlAutomationPeer) : base(item, itemsControlAutomationPeer) {
		}

		protected override AutomationControlType GetAutomationControlTypeCore() {
			return AutomationControlType.ListItem;
		}

		protected override string GetClassNameCore() {
			return this.Item.GetType().Name;
		}
	}

	public partial class RibbonControlAutomationPeer {
		internal void RaiseToggleValueChangedEvent(bool? oldValue, bool? newValue) {
			this.RaiseToggleStateChangedEvent(newValue, oldValue);
		}
	}
}

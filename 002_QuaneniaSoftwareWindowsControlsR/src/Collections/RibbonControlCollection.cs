// The collection type of the QuaneniaSoftware.Windows.Controls.Ribbon.Collections namespace that the ribbon's
// controls use; the ribbon's source lacks it.
using System.Collections.ObjectModel;
using System.Windows;
using QuaneniaSoftware.Windows.Controls.Ribbon.Controls;
using QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.Collections {

	/// <summary>
	/// The child controls of a ribbon control: each added control becomes a logical child of the owner and
	/// takes the context and variant size of the collection.
	/// </summary>
	public class RibbonControlCollection<T> : ObservableCollection<T> where T : UIElement {
		private readonly object owner;
		private readonly ControlContext context;
		private readonly VariantSize? variantSize;

		public RibbonControlCollection(object owner, ControlContext context) {
			this.owner = owner;
			this.context = context;
		}

		public RibbonControlCollection(object owner, ControlContext context, VariantSize variantSize) : this(owner, context) {
			this.variantSize = variantSize;
		}

		protected override void InsertItem(int index, T item) {
			base.InsertItem(index, item);
			this.Attach(item);
		}

		protected override void RemoveItem(int index) {
			T item = this[index];
			base.RemoveItem(index);
			this.Detach(item);
		}

		protected override void SetItem(int index, T item) {
			T oldItem = this[index];
			base.SetItem(index, item);
			this.Detach(oldItem);
			this.Attach(item);
		}

		protected override void ClearItems() {
			T[] items = new T[this.Count];
			this.CopyTo(items, 0);
			base.ClearItems();
			foreach (T item in items)
				this.Detach(item);
		}

		private void Attach(T item) {
			IVariantControl control = item as IVariantControl;
			if (control != null) {
				control.Context = this.context;
				if (this.variantSize.HasValue)
					control.VariantSize = this.variantSize.Value;
			}
			ILogicalParent parent = this.owner as ILogicalParent;
			if ((parent != null) && (item != null) && (LogicalTreeHelper.GetParent(item) == null))
				parent.AddLogicalChild(item);
		}

		private void Detach(T item) {
			ILogicalParent parent = this.owner as ILogicalParent;
			if ((parent != null) && (item != null) && (LogicalTreeHelper.GetParent(item) == this.owner))
				parent.RemoveLogicalChild(item);
		}
	}
}

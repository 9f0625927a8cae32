// Members of GalleryBase that GalleryItem calls.
using QuaneniaSoftware.Windows.Controls.Ribbon.Controls;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives {
	public abstract partial class GalleryBase {
		internal void OnItemClicked(GalleryItem item, ExecuteReason reason) {
			this.NotifyClick(item, reason);
		}

		internal void OnItemMouseEntered(GalleryItem item) {
			this.NotifyMouseEnter(item);
		}
	}
}

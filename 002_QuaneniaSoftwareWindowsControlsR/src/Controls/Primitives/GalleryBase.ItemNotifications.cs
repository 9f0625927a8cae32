// Members of GalleryBase that GalleryItem calls under their obfuscated names.
using QuaneniaSoftware.Windows.Controls.Ribbon.Controls;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives {
	public abstract partial class GalleryBase {
		internal void a(GalleryItem item, ExecuteReason reason) {
			this.NotifyClick(item, reason);
		}

		internal void a(GalleryItem item) {
			this.NotifyMouseEnter(item);
		}
	}
}

// The licensing part of the shared QuaneniaSoftware.Products framework and the ribbon's licence token and
// string resources, which the ribbon's code names but its source lacks. The licence check stays in force:
// no licence key exists here and none is made, so the provider grants no licence and
// LicenseManager.Validate refuses the ribbon window.
using System;
using System.ComponentModel;
using System.Reflection;
using System.Windows;

namespace QuaneniaSoftware.Products {

	/// <summary>Holds the licence that a control obtained for its product.</summary>
	internal abstract class QuaneniaLicenseToken : IDisposable {
		protected QuaneniaLicenseToken(object owner) {
			this.Owner = owner;
		}

		public License License { get; protected set; }
		public object Owner { get; private set; }

		public void Dispose() {
			if (this.License != null)
				this.License.Dispose();
			this.License = null;
		}

		/// <summary>Shows the product name, version and licence key.</summary>
		public void ShowAboutWindow() {
			AssemblyName name = this.GetType().Assembly.GetName();
			MessageBox.Show(string.Format("{0} {1}\n{2}", name.Name, name.Version, (this.License != null ? this.License.LicenseKey : string.Empty)), name.Name);
		}
	}

	/// <summary>
	/// The licence provider of the Quanenia products. No licence key is available to it, so it grants no
	/// licence and <see cref="LicenseManager.Validate(Type, object)"/> throws a <see cref="LicenseException"/>.
	/// </summary>
	internal sealed class QuaneniaLicenseProvider : LicenseProvider {
		public override License GetLicense(LicenseContext context, Type type, object instance, bool allowExceptions) {
			return null;
		}
	}
}

namespace QuaneniaSoftware.Products.Ribbon {

	/// <summary>The ribbon's licence token, validated when a ribbon window loads.</summary>
	[LicenseProvider(typeof(QuaneniaLicenseProvider))]
	internal sealed class RibbonLicenseToken : QuaneniaLicenseToken {
		public RibbonLicenseToken(object owner) : base(owner) {
			this.License = LicenseManager.Validate(typeof(RibbonLicenseToken), this);
		}
	}

	/// <summary>Names of the ribbon's UI strings.</summary>
	internal enum SRName {
		UICustomizeQatApplicationMenuText,
		UICustomizeQatSeparatorText,
		UICustomizeQatTabText,
		UIPopupGalleryFilterAllText,
	}

	/// <summary>The ribbon's UI strings. Their resource file is not in the source, so each string is its name.</summary>
	internal static class SR {
		internal static string GetString(SRName name) {
			return name.ToString();
		}
	}
}

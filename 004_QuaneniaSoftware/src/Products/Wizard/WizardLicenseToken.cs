using System.ComponentModel;
using QuaneniaSoftware;

namespace QuaneniaSoftware.Products.Wizard {
    /// <summary>
	/// Represents a Wizard license token.
	/// </summary>
	[LicenseProvider(typeof(WpfStudioLicenseProvider<AssemblyInfo>))]
	public sealed class WizardLicenseToken : QuaneniaLicenseToken {
		
		/// <summary>
		/// Initializes a new <see cref="WizardLicenseToken"/> instance.
		/// </summary>
		public WizardLicenseToken() : this(null) {
		}

		/// <summary>
		/// Initializes a new <see cref="WizardLicenseToken"/> instance.
		/// </summary>
		/// <param name="owner">The owner that may be used by contained objects to validate licensing.</param>
		public WizardLicenseToken(object owner) : base(owner) {
			QuaneniaLicenseProvider.EnsureLicenseProvider(this, typeof(WpfStudioLicenseProvider<AssemblyInfo>));
			this.License = LicenseManager.Validate(typeof(WizardLicenseToken), this) as QuaneniaLicense;
		}
	}
}

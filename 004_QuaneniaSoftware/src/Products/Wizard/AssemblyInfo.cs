namespace QuaneniaSoftware.Products.Wizard
{
	/// <summary>
	/// Provides version information for the assembly.
	/// </summary>
	public sealed class AssemblyInfo : global::QuaneniaSoftware.Products.AssemblyInfo
	{
		private static AssemblyInfo instance;

		private AssemblyInfo() : base() { }

		/// <summary>
		/// Returns a static instance of this class that can be used to get information about the assembly.
		/// </summary>
		public static AssemblyInfo Instance
		{
			get 
			{
				if (instance == null)
					instance = new AssemblyInfo();
				return instance;
			}
		}

		/// <summary>
		/// Returns the type of license applied for the assembly.
		/// </summary>
		public override AssemblyLicenseType LicenseType
		{
			get { return AssemblyLicenseType.LGPL; }
		}
		/// <summary>
		/// Returns the platform(s) supported for the assembly.
		/// </summary>
		public override AssemblyPlatform Platform
		{
			get
			{
				return AssemblyPlatform.WPF;
			}
		}
		/// <summary>
		/// Returns a string product code for the assembly.
		/// </summary>
		public sealed override string ProductCode
		{
			get { return "WIZARD"; }
		}
		/// <summary>
		/// Returns an integer product ID for the assembly.
		/// </summary>
		public sealed override int ProductId
		{
			get { return 1; }
		}
	}
}

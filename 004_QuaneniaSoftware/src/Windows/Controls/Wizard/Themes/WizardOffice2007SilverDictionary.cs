namespace QuaneniaSoftware.Windows.Controls.Wizard.Themes
{
	using System;
	using System.Reflection;
	using QuaneniaSoftware.Windows.Themes;

	/// <summary>
	/// Represents the Office2007Silver <see cref="Wizard"/> themed resource dictionary.
	/// </summary>
	[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
	public sealed class WizardOffice2007SilverDictionary : WizardCommonDictionary
	{
		private static WizardOffice2007SilverDictionary instance;

		/// <summary>
		/// Returns a singleton instance of the dictionary.
		/// </summary>
		public static WizardOffice2007SilverDictionary Instance
		{
			get 
			{ 
				if (instance == null)
					instance = new WizardOffice2007SilverDictionary();
				return instance;
			}
		}

		/// <summary>
		/// Gets the location of the themed dictionary (i.e. Themes/Office2007Silver.xaml).
		/// </summary>
		public override Uri LocationUri
		{
			get { return ThemedResourceDictionary.GetLocationUri(Assembly.GetExecutingAssembly(), "/Themes/Core/Wizard/Office2007Silver.xaml"); }
		}

		/// <summary>
		/// Gets a string value indicating the theme.
		/// </summary>
		public override string Theme
		{
			get { return CommonThemeName.Office2007Silver.ToString(); }
		}
	}
}

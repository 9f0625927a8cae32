namespace QuaneniaSoftware.Windows.Controls.Wizard.Themes
{
	using System;
	using System.Reflection;
	using QuaneniaSoftware.Windows.Themes;

	/// <summary>
	/// Represents the <see cref="CommonThemeName.Office2007Blue"/> <see cref="Wizard"/> themed <see cref="ResourceDictionary"/>.
	/// </summary>
	[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
	public sealed class WizardOffice2007BlueDictionary : WizardCommonDictionary
	{
		private static WizardOffice2007BlueDictionary instance;

		/// <summary>
		/// Returns a singleton instance of the dictionary.
		/// </summary>
		public static WizardOffice2007BlueDictionary Instance
		{
			get 
			{ 
				if (instance == null)
					instance = new WizardOffice2007BlueDictionary();
				return instance;
			}
		}

		/// <summary>
		/// Gets the location of the themed dictionary (i.e. Themes/Office2007Blue.xaml).
		/// </summary>
		public override Uri LocationUri
		{
			get { return ThemedResourceDictionary.GetLocationUri(Assembly.GetExecutingAssembly(), "/Themes/Core/Wizard/Office2007Blue.xaml"); }
		}

		/// <summary>
		/// Gets a string value indicating the theme.
		/// </summary>
		public override string Theme
		{
			get { return CommonThemeName.Office2007Blue.ToString(); }
		}
	}
}

namespace QuaneniaSoftware.Windows.Controls.Wizard.Themes
{
	using System;
	using System.Reflection;
	using QuaneniaSoftware.Windows.Themes;

	/// <summary>
	/// Represents the <see cref="CommonThemeName.AeroNormalColor"/> <see cref="AeroWizard"/> themed <see cref="ResourceDictionary"/>.
	/// </summary>
	[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
	public sealed class AeroWizardAeroNormalColorDictionary : AeroWizardCommonDictionary
	{
		private static AeroWizardAeroNormalColorDictionary instance;

		/// <summary>
		/// Returns a singleton instance of the dictionary.
		/// </summary>
		public static AeroWizardAeroNormalColorDictionary Instance
		{
			get 
			{ 
				if (instance == null)
					instance = new AeroWizardAeroNormalColorDictionary();
				return instance;
			}
		}

		/// <summary>
		/// Gets the location of the themed dictionary (i.e. Themes/AeroNormalColor.xaml).
		/// </summary>
		public override Uri LocationUri
		{
			get { return ThemedResourceDictionary.GetLocationUri(Assembly.GetExecutingAssembly(), "/Themes/Core/AeroWizard/AeroNormalColor.xaml"); }
		}

		/// <summary>
		/// Gets a string value indicating the theme.
		/// </summary>
		public override string Theme
		{
			get { return CommonThemeName.AeroNormalColor.ToString(); }
		}
	}
}

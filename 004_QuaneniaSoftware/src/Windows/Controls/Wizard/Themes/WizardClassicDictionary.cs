namespace QuaneniaSoftware.Windows.Controls.Wizard.Themes
{
	using System;
	using System.Reflection;
	using QuaneniaSoftware.Windows.Themes;

	/// <summary>
	/// Represents the <see cref="CommonThemeName.Classic"/> <see cref="Wizard"/> themed <see cref="ResourceDictionary"/>.
	/// </summary>
	[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
	public sealed class WizardClassicDictionary : WizardCommonDictionary
	{
		private static WizardClassicDictionary instance;

		/// <summary>
		/// Returns a singleton instance of the dictionary.
		/// </summary>
		public static WizardClassicDictionary Instance
		{
			get 
			{ 
				if (instance == null)
					instance = new WizardClassicDictionary();
				return instance;
			}
		}

		/// <summary>
		/// Gets the location of the themed dictionary (i.e. Themes/Classic.xaml).
		/// </summary>
		public override Uri LocationUri
		{
			get { return ThemedResourceDictionary.GetLocationUri(Assembly.GetExecutingAssembly(), "/Themes/Core/Wizard/Classic.xaml"); }
		}

		/// <summary>
		/// Gets a string value indicating the theme.
		/// </summary>
		public override string Theme
		{
			get { return CommonThemeName.Classic.ToString(); }
		}
	}
}

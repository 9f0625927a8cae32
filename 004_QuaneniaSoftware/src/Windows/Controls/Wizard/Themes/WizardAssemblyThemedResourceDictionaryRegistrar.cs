namespace QuaneniaSoftware.Windows.Controls.Wizard.Themes
{
	using QuaneniaSoftware.Windows.Controls.Wizard.Themes;
	using QuaneniaSoftware.Windows.Themes;

	/// <summary>
	/// Represents an object that registers theme resource dictionaries so that <see cref="ThemeManager"/> can apply the correct theme at runtime.
	/// </summary>
	public class WizardAssemblyThemedResourceDictionaryRegistrar : AssemblyThemedResourceDictionaryRegistrar
	{
		private static bool registered;

		/// <summary>
		/// Registers all resource dictionaries defined by the assembly.
		/// </summary>
		public override void Register()
		{
			// Just exit if the registration has already occured
			if (registered)
				return;
			registered = true;

			// Register the theme resource mappings
			ThemeManager.Register(CommonThemeName.AeroNormalColor.ToString(), WizardBaseDictionary.GroupName, typeof(WizardOffice2007BlackDictionary));
			
			ThemeManager.Register(CommonThemeName.Classic.ToString(), WizardBaseDictionary.GroupName, typeof(WizardClassicDictionary));
			ThemeManager.Register(CommonThemeName.Dark2010.ToString(), WizardBaseDictionary.GroupName, typeof(WizardClassicDictionary));
			ThemeManager.Register(CommonThemeName.Default.ToString(), WizardBaseDictionary.GroupName, typeof(WizardClassicDictionary));
			ThemeManager.Register(CommonThemeName.ExpressionDark.ToString(), WizardBaseDictionary.GroupName, typeof(WizardClassicDictionary));
			ThemeManager.Register(CommonThemeName.ExpressionLight.ToString(), WizardBaseDictionary.GroupName, typeof(WizardClassicDictionary));
			ThemeManager.Register(CommonThemeName.Office2007Black.ToString(), WizardBaseDictionary.GroupName, typeof(WizardOffice2007BlackDictionary));
			ThemeManager.Register(CommonThemeName.Office2007Blue.ToString(), WizardBaseDictionary.GroupName, typeof(WizardOffice2007BlueDictionary));
			ThemeManager.Register(CommonThemeName.Office2007Silver.ToString(), WizardBaseDictionary.GroupName, typeof(WizardOffice2007SilverDictionary));
			ThemeManager.Register(CommonThemeName.VS2010.ToString(), WizardBaseDictionary.GroupName, typeof(WizardClassicDictionary));
		}
	}
}

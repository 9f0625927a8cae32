namespace QuaneniaSoftware.Windows.Controls.Wizard.Themes
{
	using QuaneniaSoftware.Windows.Themes;

	/// <summary>
	/// Represents the base <see cref="ThemedResourceDictionary"/>.
	/// </summary>
	[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
	public abstract class AeroWizardBaseDictionary : ThemedResourceDictionary
	{
		/// <summary>
		/// Returns the name of the themed dictionary group.
		/// </summary>
		public const string GroupName = "AeroWizard";

		/// <summary>
		/// Gets the value that represents the group to which the themed dictionary belongs.
		/// </summary>
		public override string Group
		{
			get { return GroupName; }
		}
	}
}

namespace QuaneniaSoftware.Windows.Controls.Wizard
{
	using System;
	using System.Windows;

	/// <summary>
	/// Represents an Aero-style <see cref="Window"/> that hosts an <see cref="AeroWizard"/>.
	/// </summary>
	public class AeroWizardWindow : GlassWindow
	{
		#region Static Constructor

		/// <summary>
		/// Called to initialize static instance members.
		/// </summary>
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline")]
		static AeroWizardWindow()
		{
			// Override the default value
			GlassThicknessProperty.OverrideMetadata(typeof(AeroWizardWindow), new FrameworkPropertyMetadata(new Thickness(0, 40, 0, 0)));
		}

		#endregion

		#region Constructors

		/// <summary>
		/// Initializes a new instance of the <b>AeroWizardWindow</b> class.
		/// </summary>
		public AeroWizardWindow()
		{
			if (IsWindowsVista)
			{
				this.IsIconVisible = false;
				this.IsTitleVisible = false;
			}
		}

		#endregion

		#region Internal Static Properties

		internal static bool IsWindowsVista
		{
			get { return Environment.OSVersion.Version.Major >= 6; }
		}

		#endregion
	}
}

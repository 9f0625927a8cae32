using System.Windows;
using System.Windows.Controls;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;

namespace QuaneniaSoftware.Products.Wizard
{   
    /// <summary>
    /// Represents the branded logo for Wizard for WPF.
    /// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public partial class WizardLogo : Canvas
    {
		/// <summary>
		/// Initializes a new <see cref="WizardLogo"/> instance.
		/// </summary>
		public WizardLogo()
		{
			InitializeComponent();
		}
    }
}

/*
 * Stores a list of control paths and converts it to and from a XAML string using XamlSerializer,
 * where loading replaces whatever the list held.
 */
#define CODE_ANALYSIS
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using QuaneniaSoftware.Windows.Controls.Ribbon.Controls;
using QuaneniaSoftware.Windows.Controls.Ribbon.UI;
using QuaneniaSoftware.Windows.Serialization;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.Customization {
	/// <summary>
	/// Defines a list of <see cref="RibbonControlPath" /> instances.
	/// </summary>
	[SuppressMessage("Microsoft.Naming", "CA1710:IdentifiersShouldHaveCorrectSuffix")]
	public class RibbonControlPathList : List<RibbonControlPath> {
		internal void LoadFromString(string value) {
			// Clearing first means a string that fails to parse into a list leaves the list empty,
			// not holding old paths.
			this.Clear();

			RibbonControlPathList pathList = new XamlSerializer().LoadFromString(value) as RibbonControlPathList;
			// The as cast gives null when the parsed object is not a RibbonControlPathList, so
			// such input adds nothing.
			if (pathList != null)
				this.AddRange(pathList);
		}

		internal string SaveToString() {
			return new XamlSerializer().SaveToString(this);
		}
	}
}

#define CODE_ANALYSIS
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using QuaneniaSoftware.Windows.Controls.Ribbon.Controls;
using QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives;
using QuaneniaSoftware.Windows.Controls.Ribbon.UI;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.Customization {
	/// <summary>
	/// Defines a list of <see cref="RibbonControlPathItem" /> objects that represent the full path to a target <see cref="UIElement" />.
	/// </summary>
    [SuppressMessage("Microsoft.Naming", "CA1710:IdentifiersShouldHaveCorrectSuffix")]
	public class RibbonControlPath : List<RibbonControlPathItem> {
		
		private RibbonControlPathSourceLocation sourceLocation;


		// Private Methods
		private DependencyObject GetItemsControlTarget(ICollection items) {
			int index = (this.sourceLocation == RibbonControlPathSourceLocation.ApplicationMenuFooterButtons) ? 1 : 0;

			foreach (object obj in items) {
				DependencyObject current = obj as DependencyObject;
				if ((current == null) || (current.GetType() != this[index].Type))
					continue;

				bool matchesId;
				if (this[index].Id != null)
					matchesId = this[index].Id == RibbonControlService.GetId(current);
				else
					matchesId = RibbonControlService.GetId(current) == null;

				bool matchesLabel;
				if (this[index].Label != null)
					matchesLabel = this[index].Label == RibbonControlService.GetLabel(current);
				else
					matchesLabel = RibbonControlService.GetLabel(current) == null;

				if (matchesId && matchesLabel)
					return current;
			}

			return null;
		}
		private DependencyObject GetTarget(DependencyObject target, int index) {
			if (index >= this.Count)
				return null;

			Ribbon ribbon = target as Ribbon;
			if ((ribbon != null) && typeof(ApplicationMenu).IsAssignableFrom(this[index].Type)) {
				return GetTarget(ribbon.ApplicationMenu, index + 1);
			}

			if (target != null) {
				foreach (object obj in LogicalTreeHelper.GetChildren(target)) {
					DependencyObject current = obj as DependencyObject;
					if ((current == null) || (current.GetType() != this[index].Type))
						continue;

					bool matchesId;
					if (this[index].Id != null)
						matchesId = this[index].Id == RibbonControlService.GetId(current);
					else
						matchesId = RibbonControlService.GetId(current) == null;

					bool matchesLabel;
					if (this[index].Label != null)
						matchesLabel = this[index].Label == RibbonControlService.GetLabel(current);
					else if (RibbonControlService.GetLabel(current) == null)
						matchesLabel = true;
					else
						matchesLabel = false;

					if (matchesId && matchesLabel) {
						if (index == this.Count - 1) {
							return current;
						}
						else {
							DependencyObject result = GetTarget(current, index + 1);

							if (result != null)
								return result;
						}
					}
				}
				return null;
			}
			return null;

		}


		// Public Methods
		/// <summary>
		/// Returns a control within the specified ribbon based on the paths to the control in the list.
		/// </summary>
		/// <param name="ribbon">The ribbon containing the target control.</param>
		/// <returns>A control within the specified ribbon based on the paths to the control in the list.</returns>
		public DependencyObject GetControl(Ribbon ribbon) {
			if ((Count == 1) && (this[0].Instance != null))
				return this[0].Instance;

			if ((ribbon == null) || (Count == 0))
				return null;

			switch (this.SourceLocation) {
				case RibbonControlPathSourceLocation.ApplicationMenuFooterButtons:
					if (ribbon.ApplicationMenu != null)
						return GetItemsControlTarget(ribbon.ApplicationMenu.FooterButtons);
					else
						return null;

				case RibbonControlPathSourceLocation.RibbonTabPanelItems:
					return GetItemsControlTarget(ribbon.TabPanelItems);

				case RibbonControlPathSourceLocation.RibbonQuickAccessToolBarCommonItems:
					return GetItemsControlTarget(ribbon.QuickAccessToolBarCommonItems);
			}

			return GetTarget(ribbon, 0);
		}
		#region GetPath

		/// <summary>
		/// Returns the path to the specified target.
		/// </summary>
		/// <param name="target">The target of a path.</param>
		/// <returns>The path to the target, or <see langword="null" /> if no path could be determined.</returns>
		[SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists")]
		public static RibbonControlPath GetPath(DependencyObject target) {
			RibbonControlPath result = new RibbonControlPath();

			result.Add(new RibbonControlPathItem(target));

			DependencyObject current = LogicalTreeHelper.GetParent(target);
			UIElement element = target as UIElement;
			while (current != null) {
				ApplicationButton button = current as ApplicationButton;
				if (button != null) {
					current = button.TemplatedParent as Ribbon;
					continue;
				}

				Ribbon ribbon = current as Ribbon;
				if (ribbon != null) {
					if (result.Count != 1)
						return result;

					if (element != null) {
						if (ribbon.TabPanelItems.Contains(element)) {
							result.SourceLocation = RibbonControlPathSourceLocation.RibbonTabPanelItems;
							return result;
						}
						else if (ribbon.QuickAccessToolBarCommonItems.Contains(element)) {
							result.SourceLocation = RibbonControlPathSourceLocation.RibbonQuickAccessToolBarCommonItems;
							return result;
						}
					}
					return null;
				}

				ApplicationMenu menu = current as ApplicationMenu;
				if ((menu != null) && (result.Count == 1) && (element != null)) {
					if (menu.FooterButtons.Contains(element))
						result.SourceLocation = RibbonControlPathSourceLocation.ApplicationMenuFooterButtons;
				}

				result.Insert(0, new RibbonControlPathItem(current));
				current = LogicalTreeHelper.GetParent(current);
			}

			return null;
		}
		#endregion


		// Public Properties
		/// <summary>
		/// Gets whether the path is to clone source.
		/// </summary>
		/// <value>True if the path is to clone source; otherwise, false.</value>
		public bool IsPathToCloneSource {
			get {
				return (this.Count != 1) || (this[0].Instance == null);
			}
		}

		/// <summary>
		/// Gets or sets the location of the control at which the path begins.
		/// </summary>
		/// <value>The location of the control at which the path begins.</value>
		[DefaultValue(RibbonControlPathSourceLocation.Default)]
		public RibbonControlPathSourceLocation SourceLocation {
			get { return this.sourceLocation; }
			set { this.sourceLocation = value; }
		}
	}
}

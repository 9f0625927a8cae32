namespace QuaneniaSoftware.Windows.Controls.Ribbon.Customization {

	using QuaneniaSoftware.Products.Ribbon;
	using QuaneniaSoftware.Windows.Controls.Ribbon.Controls;
	using QuaneniaSoftware.Windows.Controls.Ribbon.UI;
	using System;
	using System.Collections.Generic;
	using System.Collections.Specialized;
	using System.Diagnostics.CodeAnalysis;
	using System.Windows;

	/// <summary>
	/// Represents a category of customizable controls for serialization purposes.
	/// </summary>
	public class RibbonControlCustomizationCategory : DependencyObject {

		#region Fields

		/// <summary>
		/// Identifies the <see cref="Label"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty LabelProperty
			= DependencyProperty.Register("Label", typeof(string), typeof(RibbonControlCustomizationCategory), new FrameworkPropertyMetadata(null));

		private UIElement sourceLocation;

		#endregion

		#region Constructors

		/// <summary>
		/// Initializes a new instance of the <see cref="RibbonControlCustomizationCategory"/> class.
		/// </summary>
		/// <param name="sourceLocation">The source user interface element.</param>
		public RibbonControlCustomizationCategory(UIElement sourceLocation) {
			this.sourceLocation = sourceLocation;

			Tab tab = sourceLocation as Tab;
			if (tab != null)
				this.Label = ((tab.Parent as ContextualTabGroup != null) ? ((ContextualTabGroup)tab.Parent).Label + @" - " : string.Empty) + tab.Label + @" " + SR.GetString(SRName.UICustomizeQatTabText);
			else if (sourceLocation is ApplicationMenu)
				this.Label = SR.GetString(SRName.UICustomizeQatApplicationMenuText);
			else if (sourceLocation != null)
				throw new ArgumentException(string.Empty, "sourceLocation");
		}

		#endregion

		#region GetControlReferencesWalk

		/// <summary>
		/// Retrieves a list of all <see cref="RibbonControlReference"/> objects within the specified <see cref="DependencyObject"/>.
		/// </summary>
		/// <param name="itemsSource">The <see cref="DependencyObject"/> to retrieve <see cref="RibbonControlReference"/> objects from.</param>
		/// <param name="controlReferencesBuffer">A <see cref="List{T}"/> of <see cref="RibbonControlReference"/> objects to append any found items to.</param>
		/// <param name="controlIdBuffer">A <see cref="StringCollection"/> used to keep track of existing references and prevent duplicates.</param>
		private void GetControlReferencesWalk(DependencyObject itemsSource, List<RibbonControlReference> controlReferencesBuffer, StringCollection controlIdBuffer) {
			foreach (object child in LogicalTreeHelper.GetChildren(itemsSource)) {
				DependencyObject itemContainer = child as DependencyObject;
				if (itemContainer != null) {
					UIElement control = itemContainer as UIElement;

					// See if the control can be placed in the QAT and has a label
					if ((control != null) && (CloneService.GetCanCloneToQuickAccessToolBar(itemContainer)) && (RibbonControlService.GetLabel(itemContainer) != null)) {
						bool referenceExists = false;
						string id = RibbonControlService.GetId(itemContainer);

						if (id != null) {
							if (controlIdBuffer.Contains(id)) {
								// See if a reference to a control with the same id and type already exists
								foreach (RibbonControlReference item in controlReferencesBuffer) {
									if ((RibbonControlService.GetId(item.Control) == id) && (item.Control.GetType() == itemContainer.GetType())) {
										referenceExists = true;
										break;
									}
								}
							}
							else
								controlIdBuffer.Add(id);
						}

						// Add to list only if no matching reference was located above
						if (referenceExists == false)
							controlReferencesBuffer.Add(new RibbonControlReference(control));
					}

					GetControlReferencesWalk(itemContainer, controlReferencesBuffer, controlIdBuffer);
				}
			}
		}

		#endregion

		#region Public Members

		#region DisposeUnusedClones

		/// <summary>
		/// Unparents and disposes clones that are no longer used.
		/// </summary>
		/// <param name="ribbon">The <see cref="Ribbon"/> to dispose QAT clones for.</param>
		/// <param name="items">The new <see cref="DeferrableObservableCollection{T}"/> of <see cref="RibbonControlReference"/> objects to dispose QAT clones for.</param>
		public static void DisposeUnusedClones(Ribbon ribbon, DeferrableObservableCollection<RibbonControlReference> items) {
			if (items != null) {
				foreach (RibbonControlReference item in items) {
					if (ribbon.QuickAccessToolBarItems.Contains(item.Control) == false)
						CloneService.DisposeClone(item.Control);
				}
			}
		}

		#endregion

		#region GetCategories

		/// <summary>
		/// Retrieves all tabs (application menu included) within the specified <see cref="Ribbon"/> element.
		/// </summary>
		/// <param name="ribbon">The source <see cref="Ribbon"/> control.</param>
		/// <returns>A collection of <see cref="RibbonControlCustomizationCategory"/> objects.</returns>
		public static DeferrableObservableCollection<RibbonControlCustomizationCategory> GetCategories(Ribbon ribbon) {
			DeferrableObservableCollection<RibbonControlCustomizationCategory> result = new DeferrableObservableCollection<RibbonControlCustomizationCategory>();

			if (ribbon.ApplicationMenu != null)
				result.Add(new RibbonControlCustomizationCategory(ribbon.ApplicationMenu));

			foreach (Tab tab in ribbon.Tabs) {
				result.Add(new RibbonControlCustomizationCategory(tab));
			}

			foreach (ContextualTabGroup group in ribbon.ContextualTabGroups) {
				foreach (object item in group.Items) {
					Tab tab = item as Tab;
					if (tab != null)
						result.Add(new RibbonControlCustomizationCategory(tab));
				}
			}

			return result;
		}

		#endregion

		#region GetControls

		/// <summary>
		/// Returns a copy of all controls contained within the category.
		/// </summary>
		/// <returns>A copy of all controls contained within the category.</returns>
		[SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate")]
		public virtual DeferrableObservableCollection<RibbonControlReference> GetControls() {
			DeferrableObservableCollection<RibbonControlReference> result = new DeferrableObservableCollection<RibbonControlReference>();

			List<RibbonControlReference> controlReferences = new List<RibbonControlReference>();
			controlReferences.Add(new RibbonControlReference(new Separator()));
			if (this.sourceLocation != null)
				this.GetControlReferencesWalk(this.sourceLocation, controlReferences, new StringCollection());
			controlReferences.Sort();

			foreach (RibbonControlReference item in controlReferences) {
				result.Add(item);
			}

			return result;
		}

		#endregion

		#region GetQuickAccessToolBarItems

		/// <summary>
		/// Returns a copy of all controls contained within the <see cref="Ribbon.QuickAccessToolBarItems"/> collection.
		/// </summary>
		/// <returns>A copy of all controls contained within the <see cref="Ribbon.QuickAccessToolBarItems"/> collection.</returns>
		public static DeferrableObservableCollection<RibbonControlReference> GetQuickAccessToolBarItems(Ribbon ribbon) {
			DeferrableObservableCollection<RibbonControlReference> result = new DeferrableObservableCollection<RibbonControlReference>();

			foreach (UIElement control in ribbon.QuickAccessToolBarItems) {
				result.Add(new RibbonControlReference(control));
			}

			return result;
		}

		#endregion

		#region Label

		/// <summary>
		/// Gets or sets the label for the control.
		/// </summary>
		/// <value>The label for the control, or <see langword="null"/> if the default should be used.</value>
		public string Label {
			get { return (string)this.GetValue(RibbonControlCustomizationCategory.LabelProperty); }
			set { this.SetValue(RibbonControlCustomizationCategory.LabelProperty, value); }
		}

		#endregion

		#region SetQuickAccessToolBarItems

		/// <summary>
		/// Sets all controls contained within the <see cref="Ribbon.QuickAccessToolBarItems"/> collection.
		/// </summary>
		/// <param name="ribbon">The <see cref="Ribbon"/> element to set the <see cref="Ribbon.QuickAccessToolBarItems"/> collection for.</param>
		/// <param name="items">The items to set as the contents of the <see cref="Ribbon.QuickAccessToolBarItems"/> collection.</param>
		public static void SetQuickAccessToolBarItems(Ribbon ribbon, DeferrableObservableCollection<RibbonControlReference> items) {
			ribbon.QuickAccessToolBarItems.BeginUpdate();
			try {
				for (int i = ribbon.QuickAccessToolBarItems.Count - 1; i >= 0; i--) {
					CloneService.DisposeClone(ribbon.QuickAccessToolBarItems[i]);
					ribbon.QuickAccessToolBarItems.RemoveAt(i);
				}

				if (items != null) {
					foreach (RibbonControlReference reference in items)
						ribbon.QuickAccessToolBarItems.Add(reference.Control);
				}
			}
			finally {
				ribbon.QuickAccessToolBarItems.EndUpdate();
			}
		}

		#endregion

		#endregion

	}

}

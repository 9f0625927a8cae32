#define CODE_ANALYSIS

using System.Windows;
using System.Windows.Automation.Peers;
using System.Diagnostics.CodeAnalysis;
using QuaneniaSoftware.Windows.Controls.Ribbon.Input;
using QuaneniaSoftware.Products.Ribbon;
using QuaneniaSoftware.Windows.Controls.Ribbon.UI;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives {
    /// <summary>
    /// Represents a button that manages a gallery's filter.
    /// </summary>
    public class PopupGalleryFilterButton : PopupButton {

        // ---- SUPPORTING METHODS ------------------------------------

        /// <summary>
        /// Initializes static properties that require initialization prior 
        /// to the first instance being constructed.
        /// </summary>
        [SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline")]
        static PopupGalleryFilterButton() {
            // Override default style key property metadata
            DefaultStyleKeyProperty.OverrideMetadata(typeof(PopupGalleryFilterButton), new FrameworkPropertyMetadata(typeof(PopupGalleryFilterButton)));

            // Cannot clone to Quick Access Toolbar
            CloneService.CanCloneToQuickAccessToolBarProperty.OverrideMetadata(typeof(PopupGalleryFilterButton), new FrameworkPropertyMetadata(false));

            // Register for preview click so the popup can be automatically closed when clicked
            EventManager.RegisterClassHandler(typeof(PopupGalleryFilterButton), ControlBase.PreviewClickEvent, new RoutedEventHandler((sender, e) => {
                var button = (PopupGalleryFilterButton)sender;
                button.Focus();
                button.IsPopupOpen = false;
            }));
        }

        /// <summary>
        /// Called when the popup opens.
        /// </summary>
        /// <returns>
        /// true if this popup button should remain open when a <see cref="Button"/> focus change is initiated; otherwise, false.
        /// </returns>
        protected override bool OnPopupOpening() {
            var originalValue = base.OnPopupOpening();

            var gallery = TemplatedParent as PopupGallery;
            if ((originalValue) && (gallery != null)) {
                var filters = gallery.GetFilters();

                var menu = new Menu();
                foreach (var filter in filters) {
                    var button = new Button(RibbonCommands.ApplyFilter);
                    button.CommandParameter = filter;
                    button.IsChecked = (gallery.FilterCategory == filter);
                    button.Label = (filter == null ? SR.GetString(SRName.UIPopupGalleryFilterAllText) : filter);

                    // Stay open when clicked
                    button.StaysOpenOnClick = true;

                    menu.Items.Add(button);
                }

                PopupContent = menu;
            }

            return (originalValue);
        }

        // ---- CONSTRUCTORS ------------------------------------------

        /// <summary>
        /// Initializes a <see cref="PopupGalleryFilterButton"/> instance.
        /// </summary>
        public PopupGalleryFilterButton() {
        }
    }
}

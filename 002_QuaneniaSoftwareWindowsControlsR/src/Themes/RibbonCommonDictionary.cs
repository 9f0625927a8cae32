/*
 * Publishes the shared resource keys, stock colors and default tint-group lists that ribbon themes
 * and templates look up, and on construction merges a resource dictionary loaded from this
 * assembly. Each key property builds a ComponentResourceKey scoped to the Ribbon type on first
 * read, caches it in a matching private static field, and returns that instance from then on, so
 * every derived theme shares one set of keys. The base constructor body runs before any derived
 * constructor body, so the merged dictionary is already in place when a subclass adds its own
 * resources. Colors and tint-group collections are rebuilt on every read.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Reflection;
using System.Windows;
using System.Windows.Interop;
using System.Windows.Media;
using QuaneniaSoftware.Windows.Themes;
namespace QuaneniaSoftware.Windows.Controls.Ribbon.Themes {
    /// <summary>
    /// Abstract base for concrete ribbon theme dictionaries. It holds no instance state of its own:
    /// everything declared here is static except the constructor, which only adds to the inherited
    /// MergedDictionaries collection. The static backing fields belong to this class and not to
    /// each subclass, so all themes built on it, however many are loaded, hand out the same cached
    /// key objects. A theme subclass supplies values under these keys; controls and templates ask
    /// for them through the public static properties further down.
    /// </summary>
    public abstract class RibbonCommonDictionary : RibbonBaseDictionary {
        /// <summary>
        /// Lazily filled cache for WindowBackgroundBrushKey. Like every field in this block, it
        /// stays null until its property is first read, then holds the one ComponentResourceKey
        /// that property returns for the rest of the process. The field is typed
        /// ComponentResourceKey while the property exposes the wider ResourceKey, so callers cannot
        /// depend on the concrete key type. Nothing else assigns these fields, so a non-null value
        /// always came from the matching getter.
        /// </summary>
        private static ComponentResourceKey windowBackgroundBrushKey;
        private static ComponentResourceKey ribbonBackgroundBrushKey;
        /// <summary>
        /// The scroll-button border keys come as a Light and Dark pair, a pattern repeated below
        /// for separators, menu separators, resize grips and slider tracks. Each half of a pair is
        /// a separate resource entry with its own cached key, so a theme has to define both;
        /// looking up one never falls back to the other. A template wanting a two-tone edge binds
        /// each line to its own key.
        /// </summary>
        private static ComponentResourceKey ribbonGroupScrollButtonBorderLightBrushKey;
        private static ComponentResourceKey ribbonGroupScrollButtonBorderDarkBrushKey;
        /// <summary>
        /// Application button keys split the button into outer and inner border and outer and inner
        /// background, four keys per visual state. Only the Normal set is declared here; the Hover
        /// and Pressed sets are declared much further down, after the window workspace key.
        /// Declaration order has no effect on lookup, since each key is matched by its type and
        /// string identifier, so the split placement only matters when searching for a member.
        /// </summary>
        private static ComponentResourceKey applicationButtonOuterBorderNormalBrushKey;
        private static ComponentResourceKey applicationButtonInnerBorderNormalBrushKey;
        private static ComponentResourceKey applicationButtonOuterBackgroundNormalBrushKey;
        private static ComponentResourceKey applicationButtonInnerBackgroundNormalBrushKey;
        /// <summary>
        /// Application menu keys cover the menu's border layers and its separate regions: header,
        /// side, footer and the additional-content area. Each region gets a single brush key rather
        /// than a per-state set, unlike the buttons around them. A theme that leaves one of these
        /// undefined leaves that region without a resolved value; nothing in this class supplies a
        /// default for a missing key.
        /// </summary>
        private static ComponentResourceKey applicationMenuOuterBorderBrushKey;
        private static ComponentResourceKey applicationMenuInnerBorderBrushKey;
        private static ComponentResourceKey applicationMenuHeaderBrushKey;
        private static ComponentResourceKey applicationMenuSideBrushKey;
        private static ComponentResourceKey applicationMenuFooterBrushKey;
        private static ComponentResourceKey applicationMenuAdditionalContentBackgroundBrushKey;
        /// <summary>
        /// Footer button keys in the application menu exist for Normal and Disabled here and for
        /// Pressed further down. The Disabled state carries only a border key, with no matching
        /// background key, so any template using these keys must take the disabled background from
        /// elsewhere or keep the normal one. Adding a new state means adding both a field here and
        /// a property below with a matching nameof.
        /// </summary>
        private static ComponentResourceKey applicationMenuFooterButtonBorderNormalBrushKey;
        private static ComponentResourceKey applicationMenuFooterButtonBackgroundNormalBrushKey;
        private static ComponentResourceKey applicationMenuFooterButtonBorderDisabledBrushKey;
        /// <summary>
        /// Two parallel button-group key pairs: one for the ribbon's button groups and one prefixed
        /// StatusBar. Keeping them as distinct keys lets a theme style the two places differently
        /// even if the controls share a template; the template chooses which pair to reference.
        /// Each pair is border plus background only.
        /// </summary>
        private static ComponentResourceKey buttonGroupBorderBrushKey;
        private static ComponentResourceKey buttonGroupBackgroundBrushKey;
        private static ComponentResourceKey statusBarButtonGroupBorderBrushKey;
        private static ComponentResourceKey statusBarButtonGroupBackgroundBrushKey;
        /// <summary>
        /// Check box keys follow a state grid of Normal, Hover, Pressed and Disabled. Normal has
        /// outer border, inner border and inner background; the other three states each add an
        /// outer background, giving four keys per state, plus one state-independent foreground key.
        /// So there are fifteen check box keys in all, and a theme must define each one separately
        /// because no key here derives from another.
        /// </summary>
        private static ComponentResourceKey checkBoxOuterBorderNormalBrushKey;
        private static ComponentResourceKey checkBoxInnerBorderNormalBrushKey;
        private static ComponentResourceKey checkBoxInnerBackgroundNormalBrushKey;
        private static ComponentResourceKey checkBoxForegroundBrushKey;
        private static ComponentResourceKey checkBoxOuterBorderHoverBrushKey;
        private static ComponentResourceKey checkBoxOuterBackgroundHoverBrushKey;
        private static ComponentResourceKey checkBoxInnerBorderHoverBrushKey;
        private static ComponentResourceKey checkBoxInnerBackgroundHoverBrushKey;
        private static ComponentResourceKey checkBoxOuterBorderPressedBrushKey;
        private static ComponentResourceKey checkBoxOuterBackgroundPressedBrushKey;
        private static ComponentResourceKey checkBoxInnerBorderPressedBrushKey;
        private static ComponentResourceKey checkBoxInnerBackgroundPressedBrushKey;
        private static ComponentResourceKey checkBoxOuterBorderDisabledBrushKey;
        private static ComponentResourceKey checkBoxOuterBackgroundDisabledBrushKey;
        private static ComponentResourceKey checkBoxInnerBorderDisabledBrushKey;
        private static ComponentResourceKey checkBoxInnerBackgroundDisabledBrushKey;
        /// <summary>
        /// Overflow-button keys for the context menu cover background only, in Normal and Hover.
        /// The matching outer border, inner border and background for the context menu itself are
        /// declared later in this block. As with every pair here, the two states are unrelated
        /// entries and do not inherit from each other.
        /// </summary>
        private static ComponentResourceKey contextMenuOverflowButtonBackgroundNormalBrushKey;
        private static ComponentResourceKey contextMenuOverflowButtonBackgroundHoverBrushKey;
        /// <summary>
        /// Contextual tab group foreground key. The background and the separator keys for the same
        /// element are declared further down, and the stock colors and the ContextualTabGroup
        /// tint-group entry at the end of the class relate to the same element by name only;
        /// nothing here ties those values to this key.
        /// </summary>
        private static ComponentResourceKey contextualTabGroupForegroundBrushKey;
        /// <summary>
        /// Edit control keys: border and background for Normal and Disabled, background only for
        /// Hover, plus a separate hover background for the button part. Because hover has no border
        /// key, a template that changes the border on hover must pull it from some other key.
        /// </summary>
        private static ComponentResourceKey editControlBorderNormalBrushKey;
        private static ComponentResourceKey editControlBackgroundNormalBrushKey;
        private static ComponentResourceKey editControlBackgroundHoverBrushKey;
        private static ComponentResourceKey editControlButtonPartBackgroundHoverBrushKey;
        private static ComponentResourceKey editControlBorderDisabledBrushKey;
        private static ComponentResourceKey editControlBackgroundDisabledBrushKey;
        /// <summary>
        /// Gallery keys: border and background for the gallery itself in Normal and Hover, then
        /// outer border, inner border and background for its button in Normal and Disabled. The
        /// button has no hover set among these keys, so hover appearance for the gallery button, if
        /// any, must come from elsewhere.
        /// </summary>
        private static ComponentResourceKey ribbonGalleryBorderNormalBrushKey;
        private static ComponentResourceKey ribbonGalleryBackgroundNormalBrushKey;
        private static ComponentResourceKey ribbonGalleryBorderHoverBrushKey;
        private static ComponentResourceKey ribbonGalleryBackgroundHoverBrushKey;
        private static ComponentResourceKey ribbonGalleryButtonOuterBorderNormalBrushKey;
        private static ComponentResourceKey ribbonGalleryButtonInnerBorderNormalBrushKey;
        private static ComponentResourceKey ribbonGalleryButtonBackgroundNormalBrushKey;
        private static ComponentResourceKey ribbonGalleryButtonOuterBorderDisabledBrushKey;
        private static ComponentResourceKey ribbonGalleryButtonInnerBorderDisabledBrushKey;
        private static ComponentResourceKey ribbonGalleryButtonBackgroundDisabledBrushKey;
        /// <summary>
        /// Popup gallery keys cover the filter area (one background, foreground in Normal and
        /// Hover) and the resize grip (separator, background, and a Dark and Light pair). All are
        /// single keys without disabled variants.
        /// </summary>
        private static ComponentResourceKey popupGalleryFilterBackgroundBrushKey;
        private static ComponentResourceKey popupGalleryFilterForegroundNormalBrushKey;
        private static ComponentResourceKey popupGalleryFilterForegroundHoverBrushKey;
        private static ComponentResourceKey popupGalleryResizeGripSeparatorBrushKey;
        private static ComponentResourceKey popupGalleryResizeGripBackgroundBrushKey;
        private static ComponentResourceKey popupGalleryResizeGripDarkBrushKey;
        private static ComponentResourceKey popupGalleryResizeGripLightBrushKey;
        /// <summary>
        /// Group keys split into Expanded and Collapsed sets. Expanded groups have outer border in
        /// Normal and Hover, one inner border and a hover background, so their normal background is
        /// not keyed here. Collapsed groups have a fuller Normal and Hover set of outer border,
        /// inner border and background, and a Pressed set that has outer border and background but
        /// no inner border.
        /// </summary>
        private static ComponentResourceKey groupExpandedOuterBorderNormalBrushKey;
        private static ComponentResourceKey groupExpandedOuterBorderHoverBrushKey;
        private static ComponentResourceKey groupExpandedInnerBorderBrushKey;
        private static ComponentResourceKey groupExpandedBackgroundHoverBrushKey;
        /// <summary>
        /// Collapsed-group keys also cover an image border and an image label background, which
        /// appear only for this state. Nine of the keys in this run carry a state word; the last
        /// two are state-independent.
        /// </summary>
        private static ComponentResourceKey groupCollapsedOuterBorderNormalBrushKey;
        private static ComponentResourceKey groupCollapsedInnerBorderNormalBrushKey;
        private static ComponentResourceKey groupCollapsedBackgroundNormalBrushKey;
        private static ComponentResourceKey groupCollapsedOuterBorderHoverBrushKey;
        private static ComponentResourceKey groupCollapsedInnerBorderHoverBrushKey;
        private static ComponentResourceKey groupCollapsedBackgroundHoverBrushKey;
        private static ComponentResourceKey groupCollapsedOuterBorderPressedBrushKey;
        private static ComponentResourceKey groupCollapsedBackgroundPressedBrushKey;
        private static ComponentResourceKey groupCollapsedImageBorderBrushKey;
        private static ComponentResourceKey groupCollapsedImageLabelBackgroundBrushKey;
        /// <summary>
        /// Group label keys give background in Normal and Hover, a foreground, and two brushes for
        /// the dialog launcher glyph numbered 1 and 2. The numbers are part of the resource
        /// identifiers through nameof, so renumbering the properties would change the identifiers a
        /// theme must use.
        /// </summary>
        private static ComponentResourceKey groupLabelBackgroundNormalBrushKey;
        private static ComponentResourceKey groupLabelBackgroundHoverBrushKey;
        private static ComponentResourceKey groupLabelForegroundBrushKey;
        private static ComponentResourceKey groupLabelDialogLauncherGlyph1BrushKey;
        private static ComponentResourceKey groupLabelDialogLauncherGlyph2BrushKey;
        /// <summary>
        /// Key tip keys are a single border, background and foreground with no state variants;
        /// screen tips below use the same three-key shape.
        /// </summary>
        private static ComponentResourceKey keyTipBorderBrushKey;
        private static ComponentResourceKey keyTipBackgroundBrushKey;
        private static ComponentResourceKey keyTipForegroundBrushKey;
        /// <summary>
        /// Menu item keys: foreground with a disabled variant, icon column background, Dark and
        /// Light separator brushes, a labeled separator background, and border plus background for
        /// the check mark. The disabled variant exists only for the foreground, so disabled items
        /// keep the same icon column and check colors unless a template switches them itself.
        /// </summary>
        private static ComponentResourceKey menuItemForegroundBrushKey;
        private static ComponentResourceKey menuItemForegroundDisabledBrushKey;
        private static ComponentResourceKey menuItemIconColumnBackgroundBrushKey;
        private static ComponentResourceKey menuSeparatorDarkBrushKey;
        private static ComponentResourceKey menuSeparatorLightBrushKey;
        private static ComponentResourceKey menuLabeledSeparatorBackgroundBrushKey;
        private static ComponentResourceKey menuItemCheckBorderBrushKey;
        private static ComponentResourceKey menuItemCheckBackgroundBrushKey;
        /// <summary>
        /// Month calendar keys cover title background, glyph, border and selection background, four
        /// unrelated single keys.
        /// </summary>
        private static ComponentResourceKey monthCalendarTitleBackgroundBrushKey;
        private static ComponentResourceKey monthCalendarGlyphBrushKey;
        private static ComponentResourceKey monthCalendarBorderBrushKey;
        private static ComponentResourceKey monthCalendarSelectionBackgroundBrushKey;
        /// <summary>
        /// Qat keys split by position: the Above set exists in Active and Inactive forms, each with
        /// border, border highlight and background, so six keys. The Below set has outer border,
        /// inner border and background with no activity split, and the overflow popup has its own
        /// border and background. The name Qat is used as it stands throughout.
        /// </summary>
        private static ComponentResourceKey qatAboveBorderActiveBrushKey;
        private static ComponentResourceKey qatAboveBorderHighlightActiveBrushKey;
        private static ComponentResourceKey qatAboveBackgroundActiveBrushKey;
        private static ComponentResourceKey qatAboveBorderInactiveBrushKey;
        private static ComponentResourceKey qatAboveBorderHighlightInactiveBrushKey;
        private static ComponentResourceKey qatAboveBackgroundInactiveBrushKey;
        private static ComponentResourceKey qatBelowOuterBorderBrushKey;
        private static ComponentResourceKey qatBelowInnerBorderBrushKey;
        private static ComponentResourceKey qatBelowBackgroundBrushKey;
        private static ComponentResourceKey qatOverflowPopupBorderBrushKey;
        private static ComponentResourceKey qatOverflowPopupBackgroundBrushKey;
        /// <summary>
        /// Ribbon control label foreground with a disabled variant, plus two arrow brushes,
        /// drop-down and right. The much larger set of ribbon control state keys (hover, pressed,
        /// popup open, selected and so on) is declared later in this block.
        /// </summary>
        private static ComponentResourceKey ribbonControlLabelForegroundBrushKey;
        private static ComponentResourceKey ribbonControlLabelForegroundDisabledBrushKey;
        private static ComponentResourceKey ribbonControlDropDownArrowBrushKey;
        private static ComponentResourceKey ribbonControlRightArrowBrushKey;
        /// <summary>
        /// Screen tip keys mirror the key tip shape: one border, one background and one foreground.
        /// </summary>
        private static ComponentResourceKey screenTipBorderBrushKey;
        private static ComponentResourceKey screenTipBackgroundBrushKey;
        private static ComponentResourceKey screenTipForegroundBrushKey;
        /// <summary>
        /// Scroll bar keys come in a base set and an Alternate set. The alternate track border and
        /// backgrounds are declared here, while the base track keys are at the end of this block.
        /// Track background is split into Horizontal and Vertical, so a theme must supply both
        /// orientations for each set.
        /// </summary>
        private static ComponentResourceKey scrollBarTrackBorderAlternateBrushKey;
        private static ComponentResourceKey scrollBarTrackHorizontalBackgroundAlternateBrushKey;
        private static ComponentResourceKey scrollBarTrackVerticalBackgroundAlternateBrushKey;
        /// <summary>
        /// Scroll bar thumb decoration is a Dark and Light pair, and button foregrounds come in
        /// Horizontal and Vertical forms each with an Alternate variant, giving four foreground
        /// keys.
        /// </summary>
        private static ComponentResourceKey scrollBarThumbDecorationDarkBrushKey;
        private static ComponentResourceKey scrollBarThumbDecorationLightBrushKey;
        private static ComponentResourceKey scrollBarButtonHorizontalForegroundBrushKey;
        private static ComponentResourceKey scrollBarButtonVerticalForegroundBrushKey;
        private static ComponentResourceKey scrollBarButtonHorizontalForegroundAlternateBrushKey;
        private static ComponentResourceKey scrollBarButtonVerticalForegroundAlternateBrushKey;
        /// <summary>
        /// Scroll bar button keys follow Normal, Hover and Pressed. Each state has outer border,
        /// inner border and background, and the background is again split into Horizontal and
        /// Vertical, so each state has four keys and the set has twelve. There is no disabled state
        /// among these keys.
        /// </summary>
        private static ComponentResourceKey scrollBarButtonOuterBorderNormalBrushKey;
        private static ComponentResourceKey scrollBarButtonInnerBorderNormalBrushKey;
        private static ComponentResourceKey scrollBarButtonHorizontalBackgroundNormalBrushKey;
        private static ComponentResourceKey scrollBarButtonVerticalBackgroundNormalBrushKey;
        private static ComponentResourceKey scrollBarButtonOuterBorderHoverBrushKey;
        private static ComponentResourceKey scrollBarButtonInnerBorderHoverBrushKey;
        private static ComponentResourceKey scrollBarButtonHorizontalBackgroundHoverBrushKey;
        private static ComponentResourceKey scrollBarButtonVerticalBackgroundHoverBrushKey;
        private static ComponentResourceKey scrollBarButtonOuterBorderPressedBrushKey;
        private static ComponentResourceKey scrollBarButtonInnerBorderPressedBrushKey;
        private static ComponentResourceKey scrollBarButtonHorizontalBackgroundPressedBrushKey;
        private static ComponentResourceKey scrollBarButtonVerticalBackgroundPressedBrushKey;
        /// <summary>
        /// General separator Dark and Light pair, distinct from the menu separator pair above, so
        /// menus and the ribbon can be themed apart.
        /// </summary>
        private static ComponentResourceKey separatorDarkBrushKey;
        private static ComponentResourceKey separatorLightBrushKey;
        /// <summary>
        /// Status bar slider keys: border, a Dark and Light track pair, and for the slider button a
        /// normal background, glyph, and outer and inner normal backgrounds. The status bar itself
        /// then has border, item background with an Alternate variant, and a Dark and Light resize
        /// grip pair.
        /// </summary>
        private static ComponentResourceKey statusBarSliderBorderBrushKey;
        private static ComponentResourceKey statusBarSliderTrackDarkBrushKey;
        private static ComponentResourceKey statusBarSliderTrackLightBrushKey;
        private static ComponentResourceKey statusBarSliderButtonBackgroundNormalBrushKey;
        private static ComponentResourceKey statusBarSliderButtonGlyphBrushKey;
        private static ComponentResourceKey statusBarSliderButtonOuterBackgroundNormalBrushKey;
        private static ComponentResourceKey statusBarSliderButtonInnerBackgroundNormalBrushKey;
        private static ComponentResourceKey statusBarBorderBrushKey;
        private static ComponentResourceKey statusBarItemBackgroundBrushKey;
        private static ComponentResourceKey statusBarItemBackgroundAlternateBrushKey;
        private static ComponentResourceKey statusBarResizeGripDarkBrushKey;
        private static ComponentResourceKey statusBarResizeGripLightBrushKey;
        /// <summary>
        /// Tab keys for the selected state cover outer border, inner border, background, a separate
        /// bottom background, and foreground. The bottom background appears only for Selected and
        /// Focused, so those two states can draw a two-part fill where other states draw one.
        /// </summary>
        private static ComponentResourceKey tabOuterBorderSelectedBrushKey;
        private static ComponentResourceKey tabInnerBorderSelectedBrushKey;
        private static ComponentResourceKey tabBackgroundSelectedBrushKey;
        private static ComponentResourceKey tabBackgroundSelectedBottomBrushKey;
        private static ComponentResourceKey tabForegroundSelectedBrushKey;
        /// <summary>
        /// Tab hover keys have an outer border and a border highlight instead of an inner border,
        /// plus a background, a background highlight with an Alternate variant, and foreground. The
        /// HoverSelected set that follows covers borders only, so a hovered selected tab takes its
        /// fill from keys of other states.
        /// </summary>
        private static ComponentResourceKey tabOuterBorderHoverBrushKey;
        private static ComponentResourceKey tabBorderHighlightHoverBrushKey;
        private static ComponentResourceKey tabBackgroundHoverBrushKey;
        private static ComponentResourceKey tabBackgroundHighlightHoverBrushKey;
        private static ComponentResourceKey tabBackgroundHighlightAlternateHoverBrushKey;
        private static ComponentResourceKey tabForegroundHoverBrushKey;
        private static ComponentResourceKey tabOuterBorderHoverSelectedBrushKey;
        private static ComponentResourceKey tabInnerBorderHoverSelectedBrushKey;
        private static ComponentResourceKey tabBorderHighlightHoverSelectedBrushKey;
        /// <summary>
        /// Tab focused keys mirror the selected layout minus the foreground: outer and inner
        /// border, background and bottom background. After them come state-independent keys for the
        /// tab separator and for the content area's outer border, inner border and background.
        /// </summary>
        private static ComponentResourceKey tabOuterBorderFocusedBrushKey;
        private static ComponentResourceKey tabInnerBorderFocusedBrushKey;
        private static ComponentResourceKey tabBackgroundFocusedBrushKey;
        private static ComponentResourceKey tabBackgroundFocusedBottomBrushKey;
        private static ComponentResourceKey tabSeparatorBrushKey;
        private static ComponentResourceKey tabContentOuterBorderBrushKey;
        private static ComponentResourceKey tabContentInnerBorderBrushKey;
        private static ComponentResourceKey tabContentBackgroundBrushKey;
        /// <summary>
        /// Window border keys come in Active and Inactive forms. Each form has an outer border and
        /// separate inner top, left, right and bottom borders, five keys each, so the four inner
        /// sides can differ. A theme must define all ten.
        /// </summary>
        private static ComponentResourceKey windowBorderActiveBrushKey;
        private static ComponentResourceKey windowInnerTopBorderActiveBrushKey;
        private static ComponentResourceKey windowInnerLeftBorderActiveBrushKey;
        private static ComponentResourceKey windowInnerRightBorderActiveBrushKey;
        private static ComponentResourceKey windowInnerBottomBorderActiveBrushKey;
        private static ComponentResourceKey windowBorderInactiveBrushKey;
        private static ComponentResourceKey windowInnerTopBorderInactiveBrushKey;
        private static ComponentResourceKey windowInnerLeftBorderInactiveBrushKey;
        private static ComponentResourceKey windowInnerRightBorderInactiveBrushKey;
        private static ComponentResourceKey windowInnerBottomBorderInactiveBrushKey;
        /// <summary>
        /// Title bar keys for Active and Inactive: background, inner border, document name
        /// foreground and application name foreground. Only the Active form has a foreground shadow
        /// key; the inactive title text has none among these keys.
        /// </summary>
        private static ComponentResourceKey windowTitleBarBackgroundActiveBrushKey;
        private static ComponentResourceKey windowTitleBarInnerBorderActiveBrushKey;
        private static ComponentResourceKey windowTitleBarDocumentNameForegroundActiveBrushKey;
        private static ComponentResourceKey windowTitleBarApplicationNameForegroundActiveBrushKey;
        private static ComponentResourceKey windowTitleBarForegroundShadowActiveBrushKey;
        private static ComponentResourceKey windowTitleBarBackgroundInactiveBrushKey;
        private static ComponentResourceKey windowTitleBarInnerBorderInactiveBrushKey;
        private static ComponentResourceKey windowTitleBarDocumentNameForegroundInactiveBrushKey;
        private static ComponentResourceKey windowTitleBarApplicationNameForegroundInactiveBrushKey;
        /// <summary>
        /// Title bar button keys combine activity (Active, Inactive), state (Disabled, Hover,
        /// Normal, and Pressed only when Active) and part (outer border, inner border, background,
        /// foreground). Hover and Pressed add a background highlight key. That gives eighteen
        /// Active keys and thirteen Inactive ones, thirty-one in all.
        /// </summary>
        private static ComponentResourceKey windowTitleBarButtonOuterBorderActiveDisabledBrushKey;
        private static ComponentResourceKey windowTitleBarButtonInnerBorderActiveDisabledBrushKey;
        private static ComponentResourceKey windowTitleBarButtonBackgroundActiveDisabledBrushKey;
        private static ComponentResourceKey windowTitleBarButtonForegroundActiveDisabledBrushKey;
        private static ComponentResourceKey windowTitleBarButtonOuterBorderActiveHoverBrushKey;
        private static ComponentResourceKey windowTitleBarButtonInnerBorderActiveHoverBrushKey;
        private static ComponentResourceKey windowTitleBarButtonBackgroundActiveHoverBrushKey;
        private static ComponentResourceKey windowTitleBarButtonBackgroundActiveHoverHighlightBrushKey;
        private static ComponentResourceKey windowTitleBarButtonForegroundActiveHoverBrushKey;
        private static ComponentResourceKey windowTitleBarButtonOuterBorderActiveNormalBrushKey;
        private static ComponentResourceKey windowTitleBarButtonInnerBorderActiveNormalBrushKey;
        private static ComponentResourceKey windowTitleBarButtonBackgroundActiveNormalBrushKey;
        private static ComponentResourceKey windowTitleBarButtonForegroundActiveNormalBrushKey;
        private static ComponentResourceKey windowTitleBarButtonOuterBorderActivePressedBrushKey;
        private static ComponentResourceKey windowTitleBarButtonInnerBorderActivePressedBrushKey;
        private static ComponentResourceKey windowTitleBarButtonBackgroundActivePressedBrushKey;
        private static ComponentResourceKey windowTitleBarButtonBackgroundActivePressedHighlightBrushKey;
        private static ComponentResourceKey windowTitleBarButtonForegroundActivePressedBrushKey;
        private static ComponentResourceKey windowTitleBarButtonOuterBorderInactiveDisabledBrushKey;
        private static ComponentResourceKey windowTitleBarButtonInnerBorderInactiveDisabledBrushKey;
        private static ComponentResourceKey windowTitleBarButtonBackgroundInactiveDisabledBrushKey;
        private static ComponentResourceKey windowTitleBarButtonForegroundInactiveDisabledBrushKey;
        private static ComponentResourceKey windowTitleBarButtonOuterBorderInactiveHoverBrushKey;
        private static ComponentResourceKey windowTitleBarButtonInnerBorderInactiveHoverBrushKey;
        private static ComponentResourceKey windowTitleBarButtonBackgroundInactiveHoverBrushKey;
        private static ComponentResourceKey windowTitleBarButtonBackgroundInactiveHoverHighlightBrushKey;
        private static ComponentResourceKey windowTitleBarButtonForegroundInactiveHoverBrushKey;
        private static ComponentResourceKey windowTitleBarButtonOuterBorderInactiveNormalBrushKey;
        private static ComponentResourceKey windowTitleBarButtonInnerBorderInactiveNormalBrushKey;
        private static ComponentResourceKey windowTitleBarButtonBackgroundInactiveNormalBrushKey;
        private static ComponentResourceKey windowTitleBarButtonForegroundInactiveNormalBrushKey;
        /// <summary>
        /// The Alternate title bar button set repeats the thirty-one keys above in exactly the same
        /// shape, with Alternate appended to each name. The two sets are independent entries. The
        /// WindowTitleBarButtonStyleKey and WindowTitleBarButtonAlternateStyleKey properties, and
        /// the WindowTitleBarButton and WindowTitleBarButtonAlternate tint groups, carry the same
        /// split by name.
        /// </summary>
        private static ComponentResourceKey windowTitleBarButtonOuterBorderActiveDisabledAlternateBrushKey;
        private static ComponentResourceKey windowTitleBarButtonInnerBorderActiveDisabledAlternateBrushKey;
        private static ComponentResourceKey windowTitleBarButtonBackgroundActiveDisabledAlternateBrushKey;
        private static ComponentResourceKey windowTitleBarButtonForegroundActiveDisabledAlternateBrushKey;
        private static ComponentResourceKey windowTitleBarButtonOuterBorderActiveHoverAlternateBrushKey;
        private static ComponentResourceKey windowTitleBarButtonInnerBorderActiveHoverAlternateBrushKey;
        private static ComponentResourceKey windowTitleBarButtonBackgroundActiveHoverAlternateBrushKey;
        private static ComponentResourceKey windowTitleBarButtonBackgroundActiveHoverHighlightAlternateBrushKey;
        private static ComponentResourceKey windowTitleBarButtonForegroundActiveHoverAlternateBrushKey;
        private static ComponentResourceKey windowTitleBarButtonOuterBorderActiveNormalAlternateBrushKey;
        private static ComponentResourceKey windowTitleBarButtonInnerBorderActiveNormalAlternateBrushKey;
        private static ComponentResourceKey windowTitleBarButtonBackgroundActiveNormalAlternateBrushKey;
        private static ComponentResourceKey windowTitleBarButtonForegroundActiveNormalAlternateBrushKey;
        private static ComponentResourceKey windowTitleBarButtonOuterBorderActivePressedAlternateBrushKey;
        private static ComponentResourceKey windowTitleBarButtonInnerBorderActivePressedAlternateBrushKey;
        private static ComponentResourceKey windowTitleBarButtonBackgroundActivePressedAlternateBrushKey;
        private static ComponentResourceKey windowTitleBarButtonBackgroundActivePressedHighlightAlternateBrushKey;
        private static ComponentResourceKey windowTitleBarButtonForegroundActivePressedAlternateBrushKey;
        private static ComponentResourceKey windowTitleBarButtonOuterBorderInactiveDisabledAlternateBrushKey;
        private static ComponentResourceKey windowTitleBarButtonInnerBorderInactiveDisabledAlternateBrushKey;
        private static ComponentResourceKey windowTitleBarButtonBackgroundInactiveDisabledAlternateBrushKey;
        private static ComponentResourceKey windowTitleBarButtonForegroundInactiveDisabledAlternateBrushKey;
        private static ComponentResourceKey windowTitleBarButtonOuterBorderInactiveHoverAlternateBrushKey;
        private static ComponentResourceKey windowTitleBarButtonInnerBorderInactiveHoverAlternateBrushKey;
        private static ComponentResourceKey windowTitleBarButtonBackgroundInactiveHoverAlternateBrushKey;
        private static ComponentResourceKey windowTitleBarButtonBackgroundInactiveHoverHighlightAlternateBrushKey;
        private static ComponentResourceKey windowTitleBarButtonForegroundInactiveHoverAlternateBrushKey;
        private static ComponentResourceKey windowTitleBarButtonOuterBorderInactiveNormalAlternateBrushKey;
        private static ComponentResourceKey windowTitleBarButtonInnerBorderInactiveNormalAlternateBrushKey;
        private static ComponentResourceKey windowTitleBarButtonBackgroundInactiveNormalAlternateBrushKey;
        private static ComponentResourceKey windowTitleBarButtonForegroundInactiveNormalAlternateBrushKey;
        /// <summary>
        /// Workspace background key for the window's content area, a single key with no activity
        /// split unlike the window borders above.
        /// </summary>
        private static ComponentResourceKey windowWorkspaceBackgroundBrushKey;
        /// <summary>
        /// Application button Hover and Pressed sets, each with the same four parts as the Normal
        /// set declared near the top: outer and inner border, outer and inner background.
        /// </summary>
        private static ComponentResourceKey applicationButtonOuterBorderHoverBrushKey;
        private static ComponentResourceKey applicationButtonInnerBorderHoverBrushKey;
        private static ComponentResourceKey applicationButtonOuterBackgroundHoverBrushKey;
        private static ComponentResourceKey applicationButtonInnerBackgroundHoverBrushKey;
        private static ComponentResourceKey applicationButtonOuterBorderPressedBrushKey;
        private static ComponentResourceKey applicationButtonInnerBorderPressedBrushKey;
        private static ComponentResourceKey applicationButtonOuterBackgroundPressedBrushKey;
        private static ComponentResourceKey applicationButtonInnerBackgroundPressedBrushKey;
        /// <summary>
        /// Pressed keys for the application menu footer button, border and background, completing
        /// the Normal and Disabled keys declared earlier.
        /// </summary>
        private static ComponentResourceKey applicationMenuFooterButtonBorderPressedBrushKey;
        private static ComponentResourceKey applicationMenuFooterButtonBackgroundPressedBrushKey;
        /// <summary>
        /// Context menu outer border, inner border and background, and the contextual tab group
        /// background with separator brushes for above and below.
        /// </summary>
        private static ComponentResourceKey contextMenuOuterBorderBrushKey;
        private static ComponentResourceKey contextMenuInnerBorderBrushKey;
        private static ComponentResourceKey contextMenuBackgroundBrushKey;
        private static ComponentResourceKey contextualTabGroupBackgroundBrushKey;
        private static ComponentResourceKey contextualTabGroupSeparatorAboveBrushKey;
        private static ComponentResourceKey contextualTabGroupSeparatorBelowBrushKey;
        /// <summary>
        /// Ribbon control state keys. Each state (Hover, SemiHover, Pressed, PopupOpen, Selected,
        /// HoverSelected, Disabled) has outer and inner border keys except SemiHover, and
        /// background keys split into Large and Small sizes. Pressed and PopupOpen also add a
        /// Radial background for each size, so those two states have six keys apiece. Hover also
        /// has outer and inner border keys, so SemiHover alone is background only.
        /// </summary>
        private static ComponentResourceKey ribbonControlOuterBorderHoverBrushKey;
        private static ComponentResourceKey ribbonControlInnerBorderHoverBrushKey;
        private static ComponentResourceKey ribbonControlLargeBackgroundHoverBrushKey;
        private static ComponentResourceKey ribbonControlSmallBackgroundHoverBrushKey;
        private static ComponentResourceKey ribbonControlLargeBackgroundSemiHoverBrushKey;
        private static ComponentResourceKey ribbonControlSmallBackgroundSemiHoverBrushKey;
        private static ComponentResourceKey ribbonControlOuterBorderPressedBrushKey;
        private static ComponentResourceKey ribbonControlInnerBorderPressedBrushKey;
        private static ComponentResourceKey ribbonControlLargeBackgroundPressedBrushKey;
        private static ComponentResourceKey ribbonControlLargeRadialBackgroundPressedBrushKey;
        private static ComponentResourceKey ribbonControlSmallBackgroundPressedBrushKey;
        private static ComponentResourceKey ribbonControlSmallRadialBackgroundPressedBrushKey;
        private static ComponentResourceKey ribbonControlOuterBorderPopupOpenBrushKey;
        private static ComponentResourceKey ribbonControlInnerBorderPopupOpenBrushKey;
        private static ComponentResourceKey ribbonControlLargeBackgroundPopupOpenBrushKey;
        private static ComponentResourceKey ribbonControlLargeRadialBackgroundPopupOpenBrushKey;
        private static ComponentResourceKey ribbonControlSmallBackgroundPopupOpenBrushKey;
        private static ComponentResourceKey ribbonControlSmallRadialBackgroundPopupOpenBrushKey;
        private static ComponentResourceKey ribbonControlOuterBorderSelectedBrushKey;
        private static ComponentResourceKey ribbonControlInnerBorderSelectedBrushKey;
        private static ComponentResourceKey ribbonControlLargeBackgroundSelectedBrushKey;
        private static ComponentResourceKey ribbonControlSmallBackgroundSelectedBrushKey;
        private static ComponentResourceKey ribbonControlOuterBorderHoverSelectedBrushKey;
        private static ComponentResourceKey ribbonControlInnerBorderHoverSelectedBrushKey;
        private static ComponentResourceKey ribbonControlLargeBackgroundHoverSelectedBrushKey;
        private static ComponentResourceKey ribbonControlSmallBackgroundHoverSelectedBrushKey;
        private static ComponentResourceKey ribbonControlOuterBorderDisabledBrushKey;
        private static ComponentResourceKey ribbonControlInnerBorderDisabledBrushKey;
        private static ComponentResourceKey ribbonControlLargeBackgroundDisabledBrushKey;
        private static ComponentResourceKey ribbonControlSmallBackgroundDisabledBrushKey;
        /// <summary>
        /// Base scroll bar track border and Horizontal and Vertical backgrounds, the counterparts
        /// of the Alternate track keys declared earlier.
        /// </summary>
        private static ComponentResourceKey scrollBarTrackBorderBrushKey;
        private static ComponentResourceKey scrollBarTrackHorizontalBackgroundBrushKey;
        private static ComponentResourceKey scrollBarTrackVerticalBackgroundBrushKey;
        /// <summary>
        /// The last five keys are not brushes: a system theme flag, the title bar font weight,
        /// whether the title bar uses the system font, and two styles for title bar buttons. They
        /// are built and cached exactly like the brush keys, so the value type behind each one is
        /// whatever the theme stores under it; nothing here checks it.
        /// </summary>
        private static ComponentResourceKey isClassicSystemThemeKey;
        private static ComponentResourceKey windowTitleBarFontWeightKey;
        private static ComponentResourceKey windowTitleBarUsesSystemFontKey;
        private static ComponentResourceKey windowTitleBarButtonStyleKey;
        private static ComponentResourceKey windowTitleBarButtonAlternateStyleKey;

        /// <summary>
        /// The suppression silences the analysis rule against calling overridable members from a
        /// constructor. Because this body runs before any derived constructor body, any override
        /// reached from here would see the derived object's fields still at their defaults, so
        /// changes to this constructor should not introduce such calls.
        /// </summary>
        [SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")]
        protected RibbonCommonDictionary() {
            // The dictionary is only loaded when the application is not hosted in a browser. When
            // browser hosted, no dictionary is merged and the instance starts with only what the
            // base class and subclasses add.
            if(!BrowserInteropHelper.IsBrowserHosted) {
                // The location value is passed straight into GetLocationUri and used nowhere else;
                // the URI it yields depends entirely on that helper.
                string location = "";
                // Assembly.GetExecutingAssembly returns the assembly containing this code, not the
                // assembly of whichever subclass is being built, so a theme subclass defined in
                // another assembly still gets the location resolved against this library's
                // assembly.
                Uri locationUri = ThemedResourceDictionary.GetLocationUri(Assembly.GetExecutingAssembly(), location);
                // A fresh dictionary is created for each instance, so two theme instances never
                // share this merged dictionary even though they share all the static keys.
                ResourceDictionary dictionary = new ResourceDictionary();
                // Setting Source makes WPF load the dictionary at that URI right away. Nothing
                // here catches a load failure, so if the resource cannot be found or parsed the
                // exception leaves the constructor and the theme object is never created.
                dictionary.Source = locationUri;
                // Count only counts the dictionary's own entries, not those inside its merged
                // dictionaries, so both are summed. A dictionary with neither (for example, Count
                // 0 and MergedDictionaries.Count 0) is dropped rather than added, keeping an empty
                // entry out of the merge chain; with 0 entries but 1 merged dictionary the sum is
                // 1 and it is added.
                if(dictionary.Count + dictionary.MergedDictionaries.Count > 0)
                    this.MergedDictionaries.Add(dictionary);
            }
        }

        /// <summary>
        /// Every key property follows this one-line pattern. On the first read the field is null,
        /// so a ComponentResourceKey is built with typeof(Ribbon) as the target-assembly type and
        /// the property's own name, here "WindowBackgroundBrushKey", as the resource identifier;
        /// the field then keeps it, and later reads return that same object. ComponentResourceKey
        /// compares by type and identifier, so an equal key built anywhere else matches the same
        /// entry.
        /// </summary>
        public static ResourceKey WindowBackgroundBrushKey { get { if(windowBackgroundBrushKey == null) windowBackgroundBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowBackgroundBrushKey)); return windowBackgroundBrushKey; } }
        /// <summary>
        /// Because nameof ties the identifier to the property name, renaming this property changes
        /// the identifier to the new name. Any XAML that names the key by its string identifier
        /// rather than through the static property would then no longer match, and the resource
        /// would silently fail to resolve.
        /// </summary>
        public static ResourceKey RibbonBackgroundBrushKey { get { if(ribbonBackgroundBrushKey == null) ribbonBackgroundBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonBackgroundBrushKey)); return ribbonBackgroundBrushKey; } }
        /// <summary>
        /// The type argument is Ribbon for every key here, not the class that declares them. With
        /// ComponentResourceKey the type marks which assembly the resource belongs to, so all these
        /// keys are scoped to the assembly that defines Ribbon regardless of which theme subclass
        /// holds the values.
        /// </summary>
        public static ResourceKey RibbonGroupScrollButtonBorderLightBrushKey { get { if(ribbonGroupScrollButtonBorderLightBrushKey == null) ribbonGroupScrollButtonBorderLightBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonGroupScrollButtonBorderLightBrushKey)); return ribbonGroupScrollButtonBorderLightBrushKey; } }
        public static ResourceKey RibbonGroupScrollButtonBorderDarkBrushKey { get { if(ribbonGroupScrollButtonBorderDarkBrushKey == null) ribbonGroupScrollButtonBorderDarkBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonGroupScrollButtonBorderDarkBrushKey)); return ribbonGroupScrollButtonBorderDarkBrushKey; } }
    
        /// <summary>
        /// Keys are returned as ResourceKey, which is what WPF lookup APIs such as FindResource and
        /// DynamicResource references accept; callers never need the ComponentResourceKey type. The
        /// getter has no side effect beyond filling the cache the first time.
        /// </summary>
        public static ResourceKey ApplicationButtonOuterBorderNormalBrushKey { get { if(applicationButtonOuterBorderNormalBrushKey == null) applicationButtonOuterBorderNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ApplicationButtonOuterBorderNormalBrushKey)); return applicationButtonOuterBorderNormalBrushKey; } }
        public static ResourceKey ApplicationButtonInnerBorderNormalBrushKey { get { if(applicationButtonInnerBorderNormalBrushKey == null) applicationButtonInnerBorderNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ApplicationButtonInnerBorderNormalBrushKey)); return applicationButtonInnerBorderNormalBrushKey; } }
        public static ResourceKey ApplicationButtonOuterBackgroundNormalBrushKey { get { if(applicationButtonOuterBackgroundNormalBrushKey == null) applicationButtonOuterBackgroundNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ApplicationButtonOuterBackgroundNormalBrushKey)); return applicationButtonOuterBackgroundNormalBrushKey; } }
        public static ResourceKey ApplicationButtonInnerBackgroundNormalBrushKey { get { if(applicationButtonInnerBackgroundNormalBrushKey == null) applicationButtonInnerBackgroundNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ApplicationButtonInnerBackgroundNormalBrushKey)); return applicationButtonInnerBackgroundNormalBrushKey; } }
        /// <summary>
        /// A caller reading ApplicationMenuOuterBorderBrushKey twice gets the same reference both
        /// times: the first read builds it with identifier "ApplicationMenuOuterBorderBrushKey",
        /// and the second sees a non-null field and skips construction.
        /// </summary>
        public static ResourceKey ApplicationMenuOuterBorderBrushKey { get { if(applicationMenuOuterBorderBrushKey == null) applicationMenuOuterBorderBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ApplicationMenuOuterBorderBrushKey)); return applicationMenuOuterBorderBrushKey; } }
        public static ResourceKey ApplicationMenuInnerBorderBrushKey { get { if(applicationMenuInnerBorderBrushKey == null) applicationMenuInnerBorderBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ApplicationMenuInnerBorderBrushKey)); return applicationMenuInnerBorderBrushKey; } }
        public static ResourceKey ApplicationMenuHeaderBrushKey { get { if(applicationMenuHeaderBrushKey == null) applicationMenuHeaderBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ApplicationMenuHeaderBrushKey)); return applicationMenuHeaderBrushKey; } }
        public static ResourceKey ApplicationMenuSideBrushKey { get { if(applicationMenuSideBrushKey == null) applicationMenuSideBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ApplicationMenuSideBrushKey)); return applicationMenuSideBrushKey; } }
        public static ResourceKey ApplicationMenuFooterBrushKey { get { if(applicationMenuFooterBrushKey == null) applicationMenuFooterBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ApplicationMenuFooterBrushKey)); return applicationMenuFooterBrushKey; } }
        public static ResourceKey ApplicationMenuAdditionalContentBackgroundBrushKey { get { if(applicationMenuAdditionalContentBackgroundBrushKey == null) applicationMenuAdditionalContentBackgroundBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ApplicationMenuAdditionalContentBackgroundBrushKey)); return applicationMenuAdditionalContentBackgroundBrushKey; } }
        public static ResourceKey ApplicationMenuFooterButtonBorderNormalBrushKey { get { if(applicationMenuFooterButtonBorderNormalBrushKey == null) applicationMenuFooterButtonBorderNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ApplicationMenuFooterButtonBorderNormalBrushKey)); return applicationMenuFooterButtonBorderNormalBrushKey; } }
        public static ResourceKey ApplicationMenuFooterButtonBackgroundNormalBrushKey { get { if(applicationMenuFooterButtonBackgroundNormalBrushKey == null) applicationMenuFooterButtonBackgroundNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ApplicationMenuFooterButtonBackgroundNormalBrushKey)); return applicationMenuFooterButtonBackgroundNormalBrushKey; } }
        public static ResourceKey ApplicationMenuFooterButtonBorderDisabledBrushKey { get { if(applicationMenuFooterButtonBorderDisabledBrushKey == null) applicationMenuFooterButtonBorderDisabledBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ApplicationMenuFooterButtonBorderDisabledBrushKey)); return applicationMenuFooterButtonBorderDisabledBrushKey; } }
        /// <summary>
        /// ButtonGroupBorderBrushKey and StatusBarButtonGroupBorderBrushKey produce different
        /// identifiers, "ButtonGroupBorderBrushKey" and "StatusBarButtonGroupBorderBrushKey", so
        /// they are separate resource entries even though both describe a button group border.
        /// </summary>
        public static ResourceKey ButtonGroupBorderBrushKey { get { if(buttonGroupBorderBrushKey == null) buttonGroupBorderBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ButtonGroupBorderBrushKey)); return buttonGroupBorderBrushKey; } }
        public static ResourceKey ButtonGroupBackgroundBrushKey { get { if(buttonGroupBackgroundBrushKey == null) buttonGroupBackgroundBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ButtonGroupBackgroundBrushKey)); return buttonGroupBackgroundBrushKey; } }
        public static ResourceKey StatusBarButtonGroupBorderBrushKey { get { if(statusBarButtonGroupBorderBrushKey == null) statusBarButtonGroupBorderBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(StatusBarButtonGroupBorderBrushKey)); return statusBarButtonGroupBorderBrushKey; } }
        public static ResourceKey StatusBarButtonGroupBackgroundBrushKey { get { if(statusBarButtonGroupBackgroundBrushKey == null) statusBarButtonGroupBackgroundBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(StatusBarButtonGroupBackgroundBrushKey)); return statusBarButtonGroupBackgroundBrushKey; } }
        /// <summary>
        /// First of the check box keys. The getter works per key, so reading only this property
        /// caches only this field; the other check box fields stay null until their own properties
        /// are read.
        /// </summary>
        public static ResourceKey CheckBoxOuterBorderNormalBrushKey { get { if(checkBoxOuterBorderNormalBrushKey == null) checkBoxOuterBorderNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(CheckBoxOuterBorderNormalBrushKey)); return checkBoxOuterBorderNormalBrushKey; } }
        public static ResourceKey CheckBoxInnerBorderNormalBrushKey { get { if(checkBoxInnerBorderNormalBrushKey == null) checkBoxInnerBorderNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(CheckBoxInnerBorderNormalBrushKey)); return checkBoxInnerBorderNormalBrushKey; } }
        public static ResourceKey CheckBoxInnerBackgroundNormalBrushKey { get { if(checkBoxInnerBackgroundNormalBrushKey == null) checkBoxInnerBackgroundNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(CheckBoxInnerBackgroundNormalBrushKey)); return checkBoxInnerBackgroundNormalBrushKey; } }
        public static ResourceKey CheckBoxForegroundBrushKey { get { if(checkBoxForegroundBrushKey == null) checkBoxForegroundBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(CheckBoxForegroundBrushKey)); return checkBoxForegroundBrushKey; } }
        public static ResourceKey CheckBoxOuterBorderHoverBrushKey { get { if(checkBoxOuterBorderHoverBrushKey == null) checkBoxOuterBorderHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(CheckBoxOuterBorderHoverBrushKey)); return checkBoxOuterBorderHoverBrushKey; } }
        public static ResourceKey CheckBoxOuterBackgroundHoverBrushKey { get { if(checkBoxOuterBackgroundHoverBrushKey == null) checkBoxOuterBackgroundHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(CheckBoxOuterBackgroundHoverBrushKey)); return checkBoxOuterBackgroundHoverBrushKey; } }
        public static ResourceKey CheckBoxInnerBorderHoverBrushKey { get { if(checkBoxInnerBorderHoverBrushKey == null) checkBoxInnerBorderHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(CheckBoxInnerBorderHoverBrushKey)); return checkBoxInnerBorderHoverBrushKey; } }
        public static ResourceKey CheckBoxInnerBackgroundHoverBrushKey { get { if(checkBoxInnerBackgroundHoverBrushKey == null) checkBoxInnerBackgroundHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(CheckBoxInnerBackgroundHoverBrushKey)); return checkBoxInnerBackgroundHoverBrushKey; } }
        public static ResourceKey CheckBoxOuterBorderPressedBrushKey { get { if(checkBoxOuterBorderPressedBrushKey == null) checkBoxOuterBorderPressedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(CheckBoxOuterBorderPressedBrushKey)); return checkBoxOuterBorderPressedBrushKey; } }
        public static ResourceKey CheckBoxOuterBackgroundPressedBrushKey { get { if(checkBoxOuterBackgroundPressedBrushKey == null) checkBoxOuterBackgroundPressedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(CheckBoxOuterBackgroundPressedBrushKey)); return checkBoxOuterBackgroundPressedBrushKey; } }
        public static ResourceKey CheckBoxInnerBorderPressedBrushKey { get { if(checkBoxInnerBorderPressedBrushKey == null) checkBoxInnerBorderPressedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(CheckBoxInnerBorderPressedBrushKey)); return checkBoxInnerBorderPressedBrushKey; } }
        public static ResourceKey CheckBoxInnerBackgroundPressedBrushKey { get { if(checkBoxInnerBackgroundPressedBrushKey == null) checkBoxInnerBackgroundPressedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(CheckBoxInnerBackgroundPressedBrushKey)); return checkBoxInnerBackgroundPressedBrushKey; } }
        public static ResourceKey CheckBoxOuterBorderDisabledBrushKey { get { if(checkBoxOuterBorderDisabledBrushKey == null) checkBoxOuterBorderDisabledBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(CheckBoxOuterBorderDisabledBrushKey)); return checkBoxOuterBorderDisabledBrushKey; } }
        public static ResourceKey CheckBoxOuterBackgroundDisabledBrushKey { get { if(checkBoxOuterBackgroundDisabledBrushKey == null) checkBoxOuterBackgroundDisabledBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(CheckBoxOuterBackgroundDisabledBrushKey)); return checkBoxOuterBackgroundDisabledBrushKey; } }
        public static ResourceKey CheckBoxInnerBorderDisabledBrushKey { get { if(checkBoxInnerBorderDisabledBrushKey == null) checkBoxInnerBorderDisabledBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(CheckBoxInnerBorderDisabledBrushKey)); return checkBoxInnerBorderDisabledBrushKey; } }
        public static ResourceKey CheckBoxInnerBackgroundDisabledBrushKey { get { if(checkBoxInnerBackgroundDisabledBrushKey == null) checkBoxInnerBackgroundDisabledBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(CheckBoxInnerBackgroundDisabledBrushKey)); return checkBoxInnerBackgroundDisabledBrushKey; } }
        /// <summary>
        /// Context menu overflow button keys. Like all keys here, this one does not check that a
        /// theme actually defines a value under it; a missing entry surfaces only at lookup time,
        /// in whatever way the caller handles it.
        /// </summary>
        public static ResourceKey ContextMenuOverflowButtonBackgroundNormalBrushKey { get { if(contextMenuOverflowButtonBackgroundNormalBrushKey == null) contextMenuOverflowButtonBackgroundNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ContextMenuOverflowButtonBackgroundNormalBrushKey)); return contextMenuOverflowButtonBackgroundNormalBrushKey; } }
        public static ResourceKey ContextMenuOverflowButtonBackgroundHoverBrushKey { get { if(contextMenuOverflowButtonBackgroundHoverBrushKey == null) contextMenuOverflowButtonBackgroundHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ContextMenuOverflowButtonBackgroundHoverBrushKey)); return contextMenuOverflowButtonBackgroundHoverBrushKey; } }
    
        /// <summary>
        /// Contextual tab group foreground key, identifier "ContextualTabGroupForegroundBrushKey".
        /// The matching background and separator key properties come later, after the application
        /// button hover and pressed keys.
        /// </summary>
        public static ResourceKey ContextualTabGroupForegroundBrushKey { get { if(contextualTabGroupForegroundBrushKey == null) contextualTabGroupForegroundBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ContextualTabGroupForegroundBrushKey)); return contextualTabGroupForegroundBrushKey; } }
    
        /// <summary>
        /// Edit control keys. Each identifier spells out both the part and the state, for example
        /// "EditControlBackgroundDisabledBrushKey", so a template switches between states by
        /// referring to different keys rather than by passing a state parameter.
        /// </summary>
        public static ResourceKey EditControlBorderNormalBrushKey { get { if(editControlBorderNormalBrushKey == null) editControlBorderNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(EditControlBorderNormalBrushKey)); return editControlBorderNormalBrushKey; } }
        public static ResourceKey EditControlBackgroundNormalBrushKey { get { if(editControlBackgroundNormalBrushKey == null) editControlBackgroundNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(EditControlBackgroundNormalBrushKey)); return editControlBackgroundNormalBrushKey; } }
        public static ResourceKey EditControlBackgroundHoverBrushKey { get { if(editControlBackgroundHoverBrushKey == null) editControlBackgroundHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(EditControlBackgroundHoverBrushKey)); return editControlBackgroundHoverBrushKey; } }
        public static ResourceKey EditControlButtonPartBackgroundHoverBrushKey { get { if(editControlButtonPartBackgroundHoverBrushKey == null) editControlButtonPartBackgroundHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(EditControlButtonPartBackgroundHoverBrushKey)); return editControlButtonPartBackgroundHoverBrushKey; } }
        public static ResourceKey EditControlBorderDisabledBrushKey { get { if(editControlBorderDisabledBrushKey == null) editControlBorderDisabledBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(EditControlBorderDisabledBrushKey)); return editControlBorderDisabledBrushKey; } }
        public static ResourceKey EditControlBackgroundDisabledBrushKey { get { if(editControlBackgroundDisabledBrushKey == null) editControlBackgroundDisabledBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(EditControlBackgroundDisabledBrushKey)); return editControlBackgroundDisabledBrushKey; } }
        /// <summary>
        /// Gallery keys. Gallery and gallery button keys share the RibbonGallery prefix, so the
        /// identifiers stay distinct from the PopupGallery keys that follow, which describe the
        /// popup's filter and resize grip.
        /// </summary>
        public static ResourceKey RibbonGalleryBorderNormalBrushKey { get { if(ribbonGalleryBorderNormalBrushKey == null) ribbonGalleryBorderNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonGalleryBorderNormalBrushKey)); return ribbonGalleryBorderNormalBrushKey; } }
        public static ResourceKey RibbonGalleryBackgroundNormalBrushKey { get { if(ribbonGalleryBackgroundNormalBrushKey == null) ribbonGalleryBackgroundNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonGalleryBackgroundNormalBrushKey)); return ribbonGalleryBackgroundNormalBrushKey; } }
        public static ResourceKey RibbonGalleryBorderHoverBrushKey { get { if(ribbonGalleryBorderHoverBrushKey == null) ribbonGalleryBorderHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonGalleryBorderHoverBrushKey)); return ribbonGalleryBorderHoverBrushKey; } }
        public static ResourceKey RibbonGalleryBackgroundHoverBrushKey { get { if(ribbonGalleryBackgroundHoverBrushKey == null) ribbonGalleryBackgroundHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonGalleryBackgroundHoverBrushKey)); return ribbonGalleryBackgroundHoverBrushKey; } }
        public static ResourceKey RibbonGalleryButtonOuterBorderNormalBrushKey { get { if(ribbonGalleryButtonOuterBorderNormalBrushKey == null) ribbonGalleryButtonOuterBorderNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonGalleryButtonOuterBorderNormalBrushKey)); return ribbonGalleryButtonOuterBorderNormalBrushKey; } }
        public static ResourceKey RibbonGalleryButtonInnerBorderNormalBrushKey { get { if(ribbonGalleryButtonInnerBorderNormalBrushKey == null) ribbonGalleryButtonInnerBorderNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonGalleryButtonInnerBorderNormalBrushKey)); return ribbonGalleryButtonInnerBorderNormalBrushKey; } }
        public static ResourceKey RibbonGalleryButtonBackgroundNormalBrushKey { get { if(ribbonGalleryButtonBackgroundNormalBrushKey == null) ribbonGalleryButtonBackgroundNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonGalleryButtonBackgroundNormalBrushKey)); return ribbonGalleryButtonBackgroundNormalBrushKey; } }
        public static ResourceKey RibbonGalleryButtonOuterBorderDisabledBrushKey { get { if(ribbonGalleryButtonOuterBorderDisabledBrushKey == null) ribbonGalleryButtonOuterBorderDisabledBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonGalleryButtonOuterBorderDisabledBrushKey)); return ribbonGalleryButtonOuterBorderDisabledBrushKey; } }
        public static ResourceKey RibbonGalleryButtonInnerBorderDisabledBrushKey { get { if(ribbonGalleryButtonInnerBorderDisabledBrushKey == null) ribbonGalleryButtonInnerBorderDisabledBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonGalleryButtonInnerBorderDisabledBrushKey)); return ribbonGalleryButtonInnerBorderDisabledBrushKey; } }
        public static ResourceKey RibbonGalleryButtonBackgroundDisabledBrushKey { get { if(ribbonGalleryButtonBackgroundDisabledBrushKey == null) ribbonGalleryButtonBackgroundDisabledBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonGalleryButtonBackgroundDisabledBrushKey)); return ribbonGalleryButtonBackgroundDisabledBrushKey; } }
        /// <summary>
        /// Popup gallery filter and resize grip keys, produced with identifiers such as
        /// "PopupGalleryResizeGripDarkBrushKey"; the Dark and Light grip keys are looked up
        /// independently.
        /// </summary>
        public static ResourceKey PopupGalleryFilterBackgroundBrushKey { get { if(popupGalleryFilterBackgroundBrushKey == null) popupGalleryFilterBackgroundBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(PopupGalleryFilterBackgroundBrushKey)); return popupGalleryFilterBackgroundBrushKey; } }
        public static ResourceKey PopupGalleryFilterForegroundNormalBrushKey { get { if(popupGalleryFilterForegroundNormalBrushKey == null) popupGalleryFilterForegroundNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(PopupGalleryFilterForegroundNormalBrushKey)); return popupGalleryFilterForegroundNormalBrushKey; } }
        public static ResourceKey PopupGalleryFilterForegroundHoverBrushKey { get { if(popupGalleryFilterForegroundHoverBrushKey == null) popupGalleryFilterForegroundHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(PopupGalleryFilterForegroundHoverBrushKey)); return popupGalleryFilterForegroundHoverBrushKey; } }
        public static ResourceKey PopupGalleryResizeGripSeparatorBrushKey { get { if(popupGalleryResizeGripSeparatorBrushKey == null) popupGalleryResizeGripSeparatorBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(PopupGalleryResizeGripSeparatorBrushKey)); return popupGalleryResizeGripSeparatorBrushKey; } }
        public static ResourceKey PopupGalleryResizeGripBackgroundBrushKey { get { if(popupGalleryResizeGripBackgroundBrushKey == null) popupGalleryResizeGripBackgroundBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(PopupGalleryResizeGripBackgroundBrushKey)); return popupGalleryResizeGripBackgroundBrushKey; } }
        public static ResourceKey PopupGalleryResizeGripDarkBrushKey { get { if(popupGalleryResizeGripDarkBrushKey == null) popupGalleryResizeGripDarkBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(PopupGalleryResizeGripDarkBrushKey)); return popupGalleryResizeGripDarkBrushKey; } }
        public static ResourceKey PopupGalleryResizeGripLightBrushKey { get { if(popupGalleryResizeGripLightBrushKey == null) popupGalleryResizeGripLightBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(PopupGalleryResizeGripLightBrushKey)); return popupGalleryResizeGripLightBrushKey; } }
    
        /// <summary>
        /// Group keys. An expanded and a collapsed group use wholly separate keys, so a theme can
        /// give the two layouts unrelated colors; no key here is reused between the two layouts.
        /// </summary>
        public static ResourceKey GroupExpandedOuterBorderNormalBrushKey { get { if(groupExpandedOuterBorderNormalBrushKey == null) groupExpandedOuterBorderNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(GroupExpandedOuterBorderNormalBrushKey)); return groupExpandedOuterBorderNormalBrushKey; } }
        public static ResourceKey GroupExpandedOuterBorderHoverBrushKey { get { if(groupExpandedOuterBorderHoverBrushKey == null) groupExpandedOuterBorderHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(GroupExpandedOuterBorderHoverBrushKey)); return groupExpandedOuterBorderHoverBrushKey; } }
        public static ResourceKey GroupExpandedInnerBorderBrushKey { get { if(groupExpandedInnerBorderBrushKey == null) groupExpandedInnerBorderBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(GroupExpandedInnerBorderBrushKey)); return groupExpandedInnerBorderBrushKey; } }
        public static ResourceKey GroupExpandedBackgroundHoverBrushKey { get { if(groupExpandedBackgroundHoverBrushKey == null) groupExpandedBackgroundHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(GroupExpandedBackgroundHoverBrushKey)); return groupExpandedBackgroundHoverBrushKey; } }
        /// <summary>
        /// Collapsed group keys. Reading GroupCollapsedOuterBorderPressedBrushKey yields identifier
        /// "GroupCollapsedOuterBorderPressedBrushKey"; there is no inner-border pressed property to
        /// read, matching the fields above.
        /// </summary>
        public static ResourceKey GroupCollapsedOuterBorderNormalBrushKey { get { if(groupCollapsedOuterBorderNormalBrushKey == null) groupCollapsedOuterBorderNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(GroupCollapsedOuterBorderNormalBrushKey)); return groupCollapsedOuterBorderNormalBrushKey; } }
        public static ResourceKey GroupCollapsedInnerBorderNormalBrushKey { get { if(groupCollapsedInnerBorderNormalBrushKey == null) groupCollapsedInnerBorderNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(GroupCollapsedInnerBorderNormalBrushKey)); return groupCollapsedInnerBorderNormalBrushKey; } }
        public static ResourceKey GroupCollapsedBackgroundNormalBrushKey { get { if(groupCollapsedBackgroundNormalBrushKey == null) groupCollapsedBackgroundNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(GroupCollapsedBackgroundNormalBrushKey)); return groupCollapsedBackgroundNormalBrushKey; } }
        public static ResourceKey GroupCollapsedOuterBorderHoverBrushKey { get { if(groupCollapsedOuterBorderHoverBrushKey == null) groupCollapsedOuterBorderHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(GroupCollapsedOuterBorderHoverBrushKey)); return groupCollapsedOuterBorderHoverBrushKey; } }
        public static ResourceKey GroupCollapsedInnerBorderHoverBrushKey { get { if(groupCollapsedInnerBorderHoverBrushKey == null) groupCollapsedInnerBorderHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(GroupCollapsedInnerBorderHoverBrushKey)); return groupCollapsedInnerBorderHoverBrushKey; } }
        public static ResourceKey GroupCollapsedBackgroundHoverBrushKey { get { if(groupCollapsedBackgroundHoverBrushKey == null) groupCollapsedBackgroundHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(GroupCollapsedBackgroundHoverBrushKey)); return groupCollapsedBackgroundHoverBrushKey; } }
        public static ResourceKey GroupCollapsedOuterBorderPressedBrushKey { get { if(groupCollapsedOuterBorderPressedBrushKey == null) groupCollapsedOuterBorderPressedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(GroupCollapsedOuterBorderPressedBrushKey)); return groupCollapsedOuterBorderPressedBrushKey; } }
        public static ResourceKey GroupCollapsedBackgroundPressedBrushKey { get { if(groupCollapsedBackgroundPressedBrushKey == null) groupCollapsedBackgroundPressedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(GroupCollapsedBackgroundPressedBrushKey)); return groupCollapsedBackgroundPressedBrushKey; } }
        public static ResourceKey GroupCollapsedImageBorderBrushKey { get { if(groupCollapsedImageBorderBrushKey == null) groupCollapsedImageBorderBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(GroupCollapsedImageBorderBrushKey)); return groupCollapsedImageBorderBrushKey; } }
        public static ResourceKey GroupCollapsedImageLabelBackgroundBrushKey { get { if(groupCollapsedImageLabelBackgroundBrushKey == null) groupCollapsedImageLabelBackgroundBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(GroupCollapsedImageLabelBackgroundBrushKey)); return groupCollapsedImageLabelBackgroundBrushKey; } }
        /// <summary>
        /// Group label keys. The dialog launcher glyph properties differ only by the digit, so
        /// their identifiers are "GroupLabelDialogLauncherGlyph1BrushKey" and
        /// "GroupLabelDialogLauncherGlyph2BrushKey".
        /// </summary>
        public static ResourceKey GroupLabelBackgroundNormalBrushKey { get { if(groupLabelBackgroundNormalBrushKey == null) groupLabelBackgroundNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(GroupLabelBackgroundNormalBrushKey)); return groupLabelBackgroundNormalBrushKey; } }
        public static ResourceKey GroupLabelBackgroundHoverBrushKey { get { if(groupLabelBackgroundHoverBrushKey == null) groupLabelBackgroundHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(GroupLabelBackgroundHoverBrushKey)); return groupLabelBackgroundHoverBrushKey; } }
        public static ResourceKey GroupLabelForegroundBrushKey { get { if(groupLabelForegroundBrushKey == null) groupLabelForegroundBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(GroupLabelForegroundBrushKey)); return groupLabelForegroundBrushKey; } }
        public static ResourceKey GroupLabelDialogLauncherGlyph1BrushKey { get { if(groupLabelDialogLauncherGlyph1BrushKey == null) groupLabelDialogLauncherGlyph1BrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(GroupLabelDialogLauncherGlyph1BrushKey)); return groupLabelDialogLauncherGlyph1BrushKey; } }
        public static ResourceKey GroupLabelDialogLauncherGlyph2BrushKey { get { if(groupLabelDialogLauncherGlyph2BrushKey == null) groupLabelDialogLauncherGlyph2BrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(GroupLabelDialogLauncherGlyph2BrushKey)); return groupLabelDialogLauncherGlyph2BrushKey; } }
    
        /// <summary>
        /// Key tip keys, three single entries built by the same lazy pattern; none depends on
        /// another being read first.
        /// </summary>
        public static ResourceKey KeyTipBorderBrushKey { get { if(keyTipBorderBrushKey == null) keyTipBorderBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(KeyTipBorderBrushKey)); return keyTipBorderBrushKey; } }
        public static ResourceKey KeyTipBackgroundBrushKey { get { if(keyTipBackgroundBrushKey == null) keyTipBackgroundBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(KeyTipBackgroundBrushKey)); return keyTipBackgroundBrushKey; } }
        public static ResourceKey KeyTipForegroundBrushKey { get { if(keyTipForegroundBrushKey == null) keyTipForegroundBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(KeyTipForegroundBrushKey)); return keyTipForegroundBrushKey; } }
    
        /// <summary>
        /// Menu item keys. The getters can be read in any order and any number of times; order of
        /// first reads has no effect because each builds only its own key.
        /// </summary>
        public static ResourceKey MenuItemForegroundBrushKey { get { if(menuItemForegroundBrushKey == null) menuItemForegroundBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(MenuItemForegroundBrushKey)); return menuItemForegroundBrushKey; } }
        public static ResourceKey MenuItemForegroundDisabledBrushKey { get { if(menuItemForegroundDisabledBrushKey == null) menuItemForegroundDisabledBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(MenuItemForegroundDisabledBrushKey)); return menuItemForegroundDisabledBrushKey; } }
        public static ResourceKey MenuItemIconColumnBackgroundBrushKey { get { if(menuItemIconColumnBackgroundBrushKey == null) menuItemIconColumnBackgroundBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(MenuItemIconColumnBackgroundBrushKey)); return menuItemIconColumnBackgroundBrushKey; } }
        public static ResourceKey MenuSeparatorDarkBrushKey { get { if(menuSeparatorDarkBrushKey == null) menuSeparatorDarkBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(MenuSeparatorDarkBrushKey)); return menuSeparatorDarkBrushKey; } }
        public static ResourceKey MenuSeparatorLightBrushKey { get { if(menuSeparatorLightBrushKey == null) menuSeparatorLightBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(MenuSeparatorLightBrushKey)); return menuSeparatorLightBrushKey; } }
        public static ResourceKey MenuLabeledSeparatorBackgroundBrushKey { get { if(menuLabeledSeparatorBackgroundBrushKey == null) menuLabeledSeparatorBackgroundBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(MenuLabeledSeparatorBackgroundBrushKey)); return menuLabeledSeparatorBackgroundBrushKey; } }
        public static ResourceKey MenuItemCheckBorderBrushKey { get { if(menuItemCheckBorderBrushKey == null) menuItemCheckBorderBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(MenuItemCheckBorderBrushKey)); return menuItemCheckBorderBrushKey; } }
        public static ResourceKey MenuItemCheckBackgroundBrushKey { get { if(menuItemCheckBackgroundBrushKey == null) menuItemCheckBackgroundBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(MenuItemCheckBackgroundBrushKey)); return menuItemCheckBackgroundBrushKey; } }
    
        /// <summary>
        /// Month calendar keys, identifiers taken from the property names, such as
        /// "MonthCalendarSelectionBackgroundBrushKey".
        /// </summary>
        public static ResourceKey MonthCalendarTitleBackgroundBrushKey { get { if(monthCalendarTitleBackgroundBrushKey == null) monthCalendarTitleBackgroundBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(MonthCalendarTitleBackgroundBrushKey)); return monthCalendarTitleBackgroundBrushKey; } }
        public static ResourceKey MonthCalendarGlyphBrushKey { get { if(monthCalendarGlyphBrushKey == null) monthCalendarGlyphBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(MonthCalendarGlyphBrushKey)); return monthCalendarGlyphBrushKey; } }
        public static ResourceKey MonthCalendarBorderBrushKey { get { if(monthCalendarBorderBrushKey == null) monthCalendarBorderBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(MonthCalendarBorderBrushKey)); return monthCalendarBorderBrushKey; } }
        public static ResourceKey MonthCalendarSelectionBackgroundBrushKey { get { if(monthCalendarSelectionBackgroundBrushKey == null) monthCalendarSelectionBackgroundBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(MonthCalendarSelectionBackgroundBrushKey)); return monthCalendarSelectionBackgroundBrushKey; } }
    
        /// <summary>
        /// Qat keys. The Active and Inactive variants are separate identifiers, so a template
        /// switching on window activity must refer to both keys and choose between them itself.
        /// </summary>
        public static ResourceKey QatAboveBorderActiveBrushKey { get { if(qatAboveBorderActiveBrushKey == null) qatAboveBorderActiveBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(QatAboveBorderActiveBrushKey)); return qatAboveBorderActiveBrushKey; } }
        public static ResourceKey QatAboveBorderHighlightActiveBrushKey { get { if(qatAboveBorderHighlightActiveBrushKey == null) qatAboveBorderHighlightActiveBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(QatAboveBorderHighlightActiveBrushKey)); return qatAboveBorderHighlightActiveBrushKey; } }
        public static ResourceKey QatAboveBackgroundActiveBrushKey { get { if(qatAboveBackgroundActiveBrushKey == null) qatAboveBackgroundActiveBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(QatAboveBackgroundActiveBrushKey)); return qatAboveBackgroundActiveBrushKey; } }
        public static ResourceKey QatAboveBorderInactiveBrushKey { get { if(qatAboveBorderInactiveBrushKey == null) qatAboveBorderInactiveBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(QatAboveBorderInactiveBrushKey)); return qatAboveBorderInactiveBrushKey; } }
        public static ResourceKey QatAboveBorderHighlightInactiveBrushKey { get { if(qatAboveBorderHighlightInactiveBrushKey == null) qatAboveBorderHighlightInactiveBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(QatAboveBorderHighlightInactiveBrushKey)); return qatAboveBorderHighlightInactiveBrushKey; } }
        public static ResourceKey QatAboveBackgroundInactiveBrushKey { get { if(qatAboveBackgroundInactiveBrushKey == null) qatAboveBackgroundInactiveBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(QatAboveBackgroundInactiveBrushKey)); return qatAboveBackgroundInactiveBrushKey; } }
        public static ResourceKey QatBelowOuterBorderBrushKey { get { if(qatBelowOuterBorderBrushKey == null) qatBelowOuterBorderBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(QatBelowOuterBorderBrushKey)); return qatBelowOuterBorderBrushKey; } }
        public static ResourceKey QatBelowInnerBorderBrushKey { get { if(qatBelowInnerBorderBrushKey == null) qatBelowInnerBorderBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(QatBelowInnerBorderBrushKey)); return qatBelowInnerBorderBrushKey; } }
        public static ResourceKey QatBelowBackgroundBrushKey { get { if(qatBelowBackgroundBrushKey == null) qatBelowBackgroundBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(QatBelowBackgroundBrushKey)); return qatBelowBackgroundBrushKey; } }
        public static ResourceKey QatOverflowPopupBorderBrushKey { get { if(qatOverflowPopupBorderBrushKey == null) qatOverflowPopupBorderBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(QatOverflowPopupBorderBrushKey)); return qatOverflowPopupBorderBrushKey; } }
        public static ResourceKey QatOverflowPopupBackgroundBrushKey { get { if(qatOverflowPopupBackgroundBrushKey == null) qatOverflowPopupBackgroundBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(QatOverflowPopupBackgroundBrushKey)); return qatOverflowPopupBackgroundBrushKey; } }
    
        /// <summary>
        /// Ribbon control label and arrow keys. The disabled label foreground is its own entry,
        /// "RibbonControlLabelForegroundDisabledBrushKey", not a derived or faded form of the
        /// normal one.
        /// </summary>
        public static ResourceKey RibbonControlLabelForegroundBrushKey { get { if(ribbonControlLabelForegroundBrushKey == null) ribbonControlLabelForegroundBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlLabelForegroundBrushKey)); return ribbonControlLabelForegroundBrushKey; } }
        public static ResourceKey RibbonControlLabelForegroundDisabledBrushKey { get { if(ribbonControlLabelForegroundDisabledBrushKey == null) ribbonControlLabelForegroundDisabledBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlLabelForegroundDisabledBrushKey)); return ribbonControlLabelForegroundDisabledBrushKey; } }
        public static ResourceKey RibbonControlDropDownArrowBrushKey { get { if(ribbonControlDropDownArrowBrushKey == null) ribbonControlDropDownArrowBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlDropDownArrowBrushKey)); return ribbonControlDropDownArrowBrushKey; } }
        public static ResourceKey RibbonControlRightArrowBrushKey { get { if(ribbonControlRightArrowBrushKey == null) ribbonControlRightArrowBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlRightArrowBrushKey)); return ribbonControlRightArrowBrushKey; } }
    
        /// <summary>
        /// Screen tip keys, built and cached like the key tip keys above.
        /// </summary>
        public static ResourceKey ScreenTipBorderBrushKey { get { if(screenTipBorderBrushKey == null) screenTipBorderBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ScreenTipBorderBrushKey)); return screenTipBorderBrushKey; } }
        public static ResourceKey ScreenTipBackgroundBrushKey { get { if(screenTipBackgroundBrushKey == null) screenTipBackgroundBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ScreenTipBackgroundBrushKey)); return screenTipBackgroundBrushKey; } }
        public static ResourceKey ScreenTipForegroundBrushKey { get { if(screenTipForegroundBrushKey == null) screenTipForegroundBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ScreenTipForegroundBrushKey)); return screenTipForegroundBrushKey; } }
    
        /// <summary>
        /// Alternate scroll bar track keys. Their base counterparts, such as
        /// ScrollBarTrackBorderBrushKey, are read through properties near the end of the class; the
        /// two sets resolve to different identifiers.
        /// </summary>
        public static ResourceKey ScrollBarTrackBorderAlternateBrushKey { get { if(scrollBarTrackBorderAlternateBrushKey == null) scrollBarTrackBorderAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ScrollBarTrackBorderAlternateBrushKey)); return scrollBarTrackBorderAlternateBrushKey; } }
        public static ResourceKey ScrollBarTrackHorizontalBackgroundAlternateBrushKey { get { if(scrollBarTrackHorizontalBackgroundAlternateBrushKey == null) scrollBarTrackHorizontalBackgroundAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ScrollBarTrackHorizontalBackgroundAlternateBrushKey)); return scrollBarTrackHorizontalBackgroundAlternateBrushKey; } }
        public static ResourceKey ScrollBarTrackVerticalBackgroundAlternateBrushKey { get { if(scrollBarTrackVerticalBackgroundAlternateBrushKey == null) scrollBarTrackVerticalBackgroundAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ScrollBarTrackVerticalBackgroundAlternateBrushKey)); return scrollBarTrackVerticalBackgroundAlternateBrushKey; } }
        /// <summary>
        /// Scroll bar thumb and button keys. The horizontal and vertical foreground properties give
        /// separate identifiers, so a template for each orientation reads its own key.
        /// </summary>
        public static ResourceKey ScrollBarThumbDecorationDarkBrushKey { get { if(scrollBarThumbDecorationDarkBrushKey == null) scrollBarThumbDecorationDarkBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ScrollBarThumbDecorationDarkBrushKey)); return scrollBarThumbDecorationDarkBrushKey; } }
        public static ResourceKey ScrollBarThumbDecorationLightBrushKey { get { if(scrollBarThumbDecorationLightBrushKey == null) scrollBarThumbDecorationLightBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ScrollBarThumbDecorationLightBrushKey)); return scrollBarThumbDecorationLightBrushKey; } }
        public static ResourceKey ScrollBarButtonHorizontalForegroundBrushKey { get { if(scrollBarButtonHorizontalForegroundBrushKey == null) scrollBarButtonHorizontalForegroundBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ScrollBarButtonHorizontalForegroundBrushKey)); return scrollBarButtonHorizontalForegroundBrushKey; } }
        public static ResourceKey ScrollBarButtonVerticalForegroundBrushKey { get { if(scrollBarButtonVerticalForegroundBrushKey == null) scrollBarButtonVerticalForegroundBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ScrollBarButtonVerticalForegroundBrushKey)); return scrollBarButtonVerticalForegroundBrushKey; } }
        public static ResourceKey ScrollBarButtonHorizontalForegroundAlternateBrushKey { get { if(scrollBarButtonHorizontalForegroundAlternateBrushKey == null) scrollBarButtonHorizontalForegroundAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ScrollBarButtonHorizontalForegroundAlternateBrushKey)); return scrollBarButtonHorizontalForegroundAlternateBrushKey; } }
        public static ResourceKey ScrollBarButtonVerticalForegroundAlternateBrushKey { get { if(scrollBarButtonVerticalForegroundAlternateBrushKey == null) scrollBarButtonVerticalForegroundAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ScrollBarButtonVerticalForegroundAlternateBrushKey)); return scrollBarButtonVerticalForegroundAlternateBrushKey; } }
        /// <summary>
        /// Scroll bar button state keys. Twelve properties here, four per state for Normal, Hover
        /// and Pressed, each resolved and cached independently.
        /// </summary>
        public static ResourceKey ScrollBarButtonOuterBorderNormalBrushKey { get { if(scrollBarButtonOuterBorderNormalBrushKey == null) scrollBarButtonOuterBorderNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ScrollBarButtonOuterBorderNormalBrushKey)); return scrollBarButtonOuterBorderNormalBrushKey; } }
        public static ResourceKey ScrollBarButtonInnerBorderNormalBrushKey { get { if(scrollBarButtonInnerBorderNormalBrushKey == null) scrollBarButtonInnerBorderNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ScrollBarButtonInnerBorderNormalBrushKey)); return scrollBarButtonInnerBorderNormalBrushKey; } }
        public static ResourceKey ScrollBarButtonHorizontalBackgroundNormalBrushKey { get { if(scrollBarButtonHorizontalBackgroundNormalBrushKey == null) scrollBarButtonHorizontalBackgroundNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ScrollBarButtonHorizontalBackgroundNormalBrushKey)); return scrollBarButtonHorizontalBackgroundNormalBrushKey; } }
        public static ResourceKey ScrollBarButtonVerticalBackgroundNormalBrushKey { get { if(scrollBarButtonVerticalBackgroundNormalBrushKey == null) scrollBarButtonVerticalBackgroundNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ScrollBarButtonVerticalBackgroundNormalBrushKey)); return scrollBarButtonVerticalBackgroundNormalBrushKey; } }
        public static ResourceKey ScrollBarButtonOuterBorderHoverBrushKey { get { if(scrollBarButtonOuterBorderHoverBrushKey == null) scrollBarButtonOuterBorderHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ScrollBarButtonOuterBorderHoverBrushKey)); return scrollBarButtonOuterBorderHoverBrushKey; } }
        public static ResourceKey ScrollBarButtonInnerBorderHoverBrushKey { get { if(scrollBarButtonInnerBorderHoverBrushKey == null) scrollBarButtonInnerBorderHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ScrollBarButtonInnerBorderHoverBrushKey)); return scrollBarButtonInnerBorderHoverBrushKey; } }
        public static ResourceKey ScrollBarButtonHorizontalBackgroundHoverBrushKey { get { if(scrollBarButtonHorizontalBackgroundHoverBrushKey == null) scrollBarButtonHorizontalBackgroundHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ScrollBarButtonHorizontalBackgroundHoverBrushKey)); return scrollBarButtonHorizontalBackgroundHoverBrushKey; } }
        public static ResourceKey ScrollBarButtonVerticalBackgroundHoverBrushKey { get { if(scrollBarButtonVerticalBackgroundHoverBrushKey == null) scrollBarButtonVerticalBackgroundHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ScrollBarButtonVerticalBackgroundHoverBrushKey)); return scrollBarButtonVerticalBackgroundHoverBrushKey; } }
        public static ResourceKey ScrollBarButtonOuterBorderPressedBrushKey { get { if(scrollBarButtonOuterBorderPressedBrushKey == null) scrollBarButtonOuterBorderPressedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ScrollBarButtonOuterBorderPressedBrushKey)); return scrollBarButtonOuterBorderPressedBrushKey; } }
        public static ResourceKey ScrollBarButtonInnerBorderPressedBrushKey { get { if(scrollBarButtonInnerBorderPressedBrushKey == null) scrollBarButtonInnerBorderPressedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ScrollBarButtonInnerBorderPressedBrushKey)); return scrollBarButtonInnerBorderPressedBrushKey; } }
        public static ResourceKey ScrollBarButtonHorizontalBackgroundPressedBrushKey { get { if(scrollBarButtonHorizontalBackgroundPressedBrushKey == null) scrollBarButtonHorizontalBackgroundPressedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ScrollBarButtonHorizontalBackgroundPressedBrushKey)); return scrollBarButtonHorizontalBackgroundPressedBrushKey; } }
        public static ResourceKey ScrollBarButtonVerticalBackgroundPressedBrushKey { get { if(scrollBarButtonVerticalBackgroundPressedBrushKey == null) scrollBarButtonVerticalBackgroundPressedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ScrollBarButtonVerticalBackgroundPressedBrushKey)); return scrollBarButtonVerticalBackgroundPressedBrushKey; } }
    
        /// <summary>
        /// General separator Dark and Light keys, identifiers "SeparatorDarkBrushKey" and
        /// "SeparatorLightBrushKey".
        /// </summary>
        public static ResourceKey SeparatorDarkBrushKey { get { if(separatorDarkBrushKey == null) separatorDarkBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(SeparatorDarkBrushKey)); return separatorDarkBrushKey; } }
        public static ResourceKey SeparatorLightBrushKey { get { if(separatorLightBrushKey == null) separatorLightBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(SeparatorLightBrushKey)); return separatorLightBrushKey; } }
    
        /// <summary>
        /// Status bar slider keys, then status bar border, item and resize grip keys; each getter
        /// touches only its own backing field.
        /// </summary>
        public static ResourceKey StatusBarSliderBorderBrushKey { get { if(statusBarSliderBorderBrushKey == null) statusBarSliderBorderBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(StatusBarSliderBorderBrushKey)); return statusBarSliderBorderBrushKey; } }
        public static ResourceKey StatusBarSliderTrackDarkBrushKey { get { if(statusBarSliderTrackDarkBrushKey == null) statusBarSliderTrackDarkBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(StatusBarSliderTrackDarkBrushKey)); return statusBarSliderTrackDarkBrushKey; } }
        public static ResourceKey StatusBarSliderTrackLightBrushKey { get { if(statusBarSliderTrackLightBrushKey == null) statusBarSliderTrackLightBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(StatusBarSliderTrackLightBrushKey)); return statusBarSliderTrackLightBrushKey; } }
        public static ResourceKey StatusBarSliderButtonBackgroundNormalBrushKey { get { if(statusBarSliderButtonBackgroundNormalBrushKey == null) statusBarSliderButtonBackgroundNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(StatusBarSliderButtonBackgroundNormalBrushKey)); return statusBarSliderButtonBackgroundNormalBrushKey; } }
        public static ResourceKey StatusBarSliderButtonGlyphBrushKey { get { if(statusBarSliderButtonGlyphBrushKey == null) statusBarSliderButtonGlyphBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(StatusBarSliderButtonGlyphBrushKey)); return statusBarSliderButtonGlyphBrushKey; } }
        public static ResourceKey StatusBarSliderButtonOuterBackgroundNormalBrushKey { get { if(statusBarSliderButtonOuterBackgroundNormalBrushKey == null) statusBarSliderButtonOuterBackgroundNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(StatusBarSliderButtonOuterBackgroundNormalBrushKey)); return statusBarSliderButtonOuterBackgroundNormalBrushKey; } }
        public static ResourceKey StatusBarSliderButtonInnerBackgroundNormalBrushKey { get { if(statusBarSliderButtonInnerBackgroundNormalBrushKey == null) statusBarSliderButtonInnerBackgroundNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(StatusBarSliderButtonInnerBackgroundNormalBrushKey)); return statusBarSliderButtonInnerBackgroundNormalBrushKey; } }
        public static ResourceKey StatusBarBorderBrushKey { get { if(statusBarBorderBrushKey == null) statusBarBorderBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(StatusBarBorderBrushKey)); return statusBarBorderBrushKey; } }
        public static ResourceKey StatusBarItemBackgroundBrushKey { get { if(statusBarItemBackgroundBrushKey == null) statusBarItemBackgroundBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(StatusBarItemBackgroundBrushKey)); return statusBarItemBackgroundBrushKey; } }
        public static ResourceKey StatusBarItemBackgroundAlternateBrushKey { get { if(statusBarItemBackgroundAlternateBrushKey == null) statusBarItemBackgroundAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(StatusBarItemBackgroundAlternateBrushKey)); return statusBarItemBackgroundAlternateBrushKey; } }
        public static ResourceKey StatusBarResizeGripDarkBrushKey { get { if(statusBarResizeGripDarkBrushKey == null) statusBarResizeGripDarkBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(StatusBarResizeGripDarkBrushKey)); return statusBarResizeGripDarkBrushKey; } }
        public static ResourceKey StatusBarResizeGripLightBrushKey { get { if(statusBarResizeGripLightBrushKey == null) statusBarResizeGripLightBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(StatusBarResizeGripLightBrushKey)); return statusBarResizeGripLightBrushKey; } }
    
        /// <summary>
        /// Tab keys. The selected and focused states each have a separate bottom-background
        /// property, "TabBackgroundSelectedBottomBrushKey" and
        /// "TabBackgroundFocusedBottomBrushKey", alongside the main background.
        /// </summary>
        public static ResourceKey TabOuterBorderSelectedBrushKey { get { if(tabOuterBorderSelectedBrushKey == null) tabOuterBorderSelectedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(TabOuterBorderSelectedBrushKey)); return tabOuterBorderSelectedBrushKey; } }
        public static ResourceKey TabInnerBorderSelectedBrushKey { get { if(tabInnerBorderSelectedBrushKey == null) tabInnerBorderSelectedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(TabInnerBorderSelectedBrushKey)); return tabInnerBorderSelectedBrushKey; } }
        public static ResourceKey TabBackgroundSelectedBrushKey { get { if(tabBackgroundSelectedBrushKey == null) tabBackgroundSelectedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(TabBackgroundSelectedBrushKey)); return tabBackgroundSelectedBrushKey; } }
        public static ResourceKey TabBackgroundSelectedBottomBrushKey { get { if(tabBackgroundSelectedBottomBrushKey == null) tabBackgroundSelectedBottomBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(TabBackgroundSelectedBottomBrushKey)); return tabBackgroundSelectedBottomBrushKey; } }
        public static ResourceKey TabForegroundSelectedBrushKey { get { if(tabForegroundSelectedBrushKey == null) tabForegroundSelectedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(TabForegroundSelectedBrushKey)); return tabForegroundSelectedBrushKey; } }
        /// <summary>
        /// Tab hover keys. TabBackgroundHighlightAlternateHoverBrushKey places Alternate before
        /// Hover in its name, unlike the title bar button keys which end with Alternate, so the
        /// identifier must be spelled exactly as the property name.
        /// </summary>
        public static ResourceKey TabOuterBorderHoverBrushKey { get { if(tabOuterBorderHoverBrushKey == null) tabOuterBorderHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(TabOuterBorderHoverBrushKey)); return tabOuterBorderHoverBrushKey; } }
        public static ResourceKey TabBorderHighlightHoverBrushKey { get { if(tabBorderHighlightHoverBrushKey == null) tabBorderHighlightHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(TabBorderHighlightHoverBrushKey)); return tabBorderHighlightHoverBrushKey; } }
        public static ResourceKey TabBackgroundHoverBrushKey { get { if(tabBackgroundHoverBrushKey == null) tabBackgroundHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(TabBackgroundHoverBrushKey)); return tabBackgroundHoverBrushKey; } }
        public static ResourceKey TabBackgroundHighlightHoverBrushKey { get { if(tabBackgroundHighlightHoverBrushKey == null) tabBackgroundHighlightHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(TabBackgroundHighlightHoverBrushKey)); return tabBackgroundHighlightHoverBrushKey; } }
        public static ResourceKey TabBackgroundHighlightAlternateHoverBrushKey { get { if(tabBackgroundHighlightAlternateHoverBrushKey == null) tabBackgroundHighlightAlternateHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(TabBackgroundHighlightAlternateHoverBrushKey)); return tabBackgroundHighlightAlternateHoverBrushKey; } }
        public static ResourceKey TabForegroundHoverBrushKey { get { if(tabForegroundHoverBrushKey == null) tabForegroundHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(TabForegroundHoverBrushKey)); return tabForegroundHoverBrushKey; } }
        public static ResourceKey TabOuterBorderHoverSelectedBrushKey { get { if(tabOuterBorderHoverSelectedBrushKey == null) tabOuterBorderHoverSelectedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(TabOuterBorderHoverSelectedBrushKey)); return tabOuterBorderHoverSelectedBrushKey; } }
        public static ResourceKey TabInnerBorderHoverSelectedBrushKey { get { if(tabInnerBorderHoverSelectedBrushKey == null) tabInnerBorderHoverSelectedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(TabInnerBorderHoverSelectedBrushKey)); return tabInnerBorderHoverSelectedBrushKey; } }
        public static ResourceKey TabBorderHighlightHoverSelectedBrushKey { get { if(tabBorderHighlightHoverSelectedBrushKey == null) tabBorderHighlightHoverSelectedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(TabBorderHighlightHoverSelectedBrushKey)); return tabBorderHighlightHoverSelectedBrushKey; } }
        /// <summary>
        /// Tab focused keys, followed by the tab separator and tab content keys that apply
        /// regardless of tab state.
        /// </summary>
        public static ResourceKey TabOuterBorderFocusedBrushKey { get { if(tabOuterBorderFocusedBrushKey == null) tabOuterBorderFocusedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(TabOuterBorderFocusedBrushKey)); return tabOuterBorderFocusedBrushKey; } }
        public static ResourceKey TabInnerBorderFocusedBrushKey { get { if(tabInnerBorderFocusedBrushKey == null) tabInnerBorderFocusedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(TabInnerBorderFocusedBrushKey)); return tabInnerBorderFocusedBrushKey; } }
        public static ResourceKey TabBackgroundFocusedBrushKey { get { if(tabBackgroundFocusedBrushKey == null) tabBackgroundFocusedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(TabBackgroundFocusedBrushKey)); return tabBackgroundFocusedBrushKey; } }
        public static ResourceKey TabBackgroundFocusedBottomBrushKey { get { if(tabBackgroundFocusedBottomBrushKey == null) tabBackgroundFocusedBottomBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(TabBackgroundFocusedBottomBrushKey)); return tabBackgroundFocusedBottomBrushKey; } }
        public static ResourceKey TabSeparatorBrushKey { get { if(tabSeparatorBrushKey == null) tabSeparatorBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(TabSeparatorBrushKey)); return tabSeparatorBrushKey; } }
        public static ResourceKey TabContentOuterBorderBrushKey { get { if(tabContentOuterBorderBrushKey == null) tabContentOuterBorderBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(TabContentOuterBorderBrushKey)); return tabContentOuterBorderBrushKey; } }
        public static ResourceKey TabContentInnerBorderBrushKey { get { if(tabContentInnerBorderBrushKey == null) tabContentInnerBorderBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(TabContentInnerBorderBrushKey)); return tabContentInnerBorderBrushKey; } }
        public static ResourceKey TabContentBackgroundBrushKey { get { if(tabContentBackgroundBrushKey == null) tabContentBackgroundBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(TabContentBackgroundBrushKey)); return tabContentBackgroundBrushKey; } }
    
        /// <summary>
        /// Window border keys. The Active and Inactive sets each expose five properties, outer
        /// border plus one per inner side.
        /// </summary>
        public static ResourceKey WindowBorderActiveBrushKey { get { if(windowBorderActiveBrushKey == null) windowBorderActiveBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowBorderActiveBrushKey)); return windowBorderActiveBrushKey; } }
        public static ResourceKey WindowInnerTopBorderActiveBrushKey { get { if(windowInnerTopBorderActiveBrushKey == null) windowInnerTopBorderActiveBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowInnerTopBorderActiveBrushKey)); return windowInnerTopBorderActiveBrushKey; } }
        public static ResourceKey WindowInnerLeftBorderActiveBrushKey { get { if(windowInnerLeftBorderActiveBrushKey == null) windowInnerLeftBorderActiveBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowInnerLeftBorderActiveBrushKey)); return windowInnerLeftBorderActiveBrushKey; } }
        public static ResourceKey WindowInnerRightBorderActiveBrushKey { get { if(windowInnerRightBorderActiveBrushKey == null) windowInnerRightBorderActiveBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowInnerRightBorderActiveBrushKey)); return windowInnerRightBorderActiveBrushKey; } }
        public static ResourceKey WindowInnerBottomBorderActiveBrushKey { get { if(windowInnerBottomBorderActiveBrushKey == null) windowInnerBottomBorderActiveBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowInnerBottomBorderActiveBrushKey)); return windowInnerBottomBorderActiveBrushKey; } }
        public static ResourceKey WindowBorderInactiveBrushKey { get { if(windowBorderInactiveBrushKey == null) windowBorderInactiveBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowBorderInactiveBrushKey)); return windowBorderInactiveBrushKey; } }
        public static ResourceKey WindowInnerTopBorderInactiveBrushKey { get { if(windowInnerTopBorderInactiveBrushKey == null) windowInnerTopBorderInactiveBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowInnerTopBorderInactiveBrushKey)); return windowInnerTopBorderInactiveBrushKey; } }
        public static ResourceKey WindowInnerLeftBorderInactiveBrushKey { get { if(windowInnerLeftBorderInactiveBrushKey == null) windowInnerLeftBorderInactiveBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowInnerLeftBorderInactiveBrushKey)); return windowInnerLeftBorderInactiveBrushKey; } }
        public static ResourceKey WindowInnerRightBorderInactiveBrushKey { get { if(windowInnerRightBorderInactiveBrushKey == null) windowInnerRightBorderInactiveBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowInnerRightBorderInactiveBrushKey)); return windowInnerRightBorderInactiveBrushKey; } }
        public static ResourceKey WindowInnerBottomBorderInactiveBrushKey { get { if(windowInnerBottomBorderInactiveBrushKey == null) windowInnerBottomBorderInactiveBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowInnerBottomBorderInactiveBrushKey)); return windowInnerBottomBorderInactiveBrushKey; } }
        /// <summary>
        /// Title bar keys. WindowTitleBarForegroundShadowActiveBrushKey has no Inactive counterpart
        /// property, so nothing here names a shadow brush for an inactive window.
        /// </summary>
        public static ResourceKey WindowTitleBarBackgroundActiveBrushKey { get { if(windowTitleBarBackgroundActiveBrushKey == null) windowTitleBarBackgroundActiveBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarBackgroundActiveBrushKey)); return windowTitleBarBackgroundActiveBrushKey; } }
        public static ResourceKey WindowTitleBarInnerBorderActiveBrushKey { get { if(windowTitleBarInnerBorderActiveBrushKey == null) windowTitleBarInnerBorderActiveBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarInnerBorderActiveBrushKey)); return windowTitleBarInnerBorderActiveBrushKey; } }
        public static ResourceKey WindowTitleBarDocumentNameForegroundActiveBrushKey { get { if(windowTitleBarDocumentNameForegroundActiveBrushKey == null) windowTitleBarDocumentNameForegroundActiveBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarDocumentNameForegroundActiveBrushKey)); return windowTitleBarDocumentNameForegroundActiveBrushKey; } }
        public static ResourceKey WindowTitleBarApplicationNameForegroundActiveBrushKey { get { if(windowTitleBarApplicationNameForegroundActiveBrushKey == null) windowTitleBarApplicationNameForegroundActiveBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarApplicationNameForegroundActiveBrushKey)); return windowTitleBarApplicationNameForegroundActiveBrushKey; } }
        public static ResourceKey WindowTitleBarForegroundShadowActiveBrushKey { get { if(windowTitleBarForegroundShadowActiveBrushKey == null) windowTitleBarForegroundShadowActiveBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarForegroundShadowActiveBrushKey)); return windowTitleBarForegroundShadowActiveBrushKey; } }
        public static ResourceKey WindowTitleBarBackgroundInactiveBrushKey { get { if(windowTitleBarBackgroundInactiveBrushKey == null) windowTitleBarBackgroundInactiveBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarBackgroundInactiveBrushKey)); return windowTitleBarBackgroundInactiveBrushKey; } }
        public static ResourceKey WindowTitleBarInnerBorderInactiveBrushKey { get { if(windowTitleBarInnerBorderInactiveBrushKey == null) windowTitleBarInnerBorderInactiveBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarInnerBorderInactiveBrushKey)); return windowTitleBarInnerBorderInactiveBrushKey; } }
        public static ResourceKey WindowTitleBarDocumentNameForegroundInactiveBrushKey { get { if(windowTitleBarDocumentNameForegroundInactiveBrushKey == null) windowTitleBarDocumentNameForegroundInactiveBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarDocumentNameForegroundInactiveBrushKey)); return windowTitleBarDocumentNameForegroundInactiveBrushKey; } }
        public static ResourceKey WindowTitleBarApplicationNameForegroundInactiveBrushKey { get { if(windowTitleBarApplicationNameForegroundInactiveBrushKey == null) windowTitleBarApplicationNameForegroundInactiveBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarApplicationNameForegroundInactiveBrushKey)); return windowTitleBarApplicationNameForegroundInactiveBrushKey; } }
        /// <summary>
        /// Title bar button keys for the active window, in Disabled, Hover, Normal and Pressed
        /// order, each built with identifiers such as
        /// "WindowTitleBarButtonBackgroundActiveHoverHighlightBrushKey".
        /// </summary>
        public static ResourceKey WindowTitleBarButtonOuterBorderActiveDisabledBrushKey { get { if(windowTitleBarButtonOuterBorderActiveDisabledBrushKey == null) windowTitleBarButtonOuterBorderActiveDisabledBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonOuterBorderActiveDisabledBrushKey)); return windowTitleBarButtonOuterBorderActiveDisabledBrushKey; } }
        public static ResourceKey WindowTitleBarButtonInnerBorderActiveDisabledBrushKey { get { if(windowTitleBarButtonInnerBorderActiveDisabledBrushKey == null) windowTitleBarButtonInnerBorderActiveDisabledBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonInnerBorderActiveDisabledBrushKey)); return windowTitleBarButtonInnerBorderActiveDisabledBrushKey; } }
        public static ResourceKey WindowTitleBarButtonBackgroundActiveDisabledBrushKey { get { if(windowTitleBarButtonBackgroundActiveDisabledBrushKey == null) windowTitleBarButtonBackgroundActiveDisabledBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonBackgroundActiveDisabledBrushKey)); return windowTitleBarButtonBackgroundActiveDisabledBrushKey; } }
        public static ResourceKey WindowTitleBarButtonForegroundActiveDisabledBrushKey { get { if(windowTitleBarButtonForegroundActiveDisabledBrushKey == null) windowTitleBarButtonForegroundActiveDisabledBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonForegroundActiveDisabledBrushKey)); return windowTitleBarButtonForegroundActiveDisabledBrushKey; } }
        public static ResourceKey WindowTitleBarButtonOuterBorderActiveHoverBrushKey { get { if(windowTitleBarButtonOuterBorderActiveHoverBrushKey == null) windowTitleBarButtonOuterBorderActiveHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonOuterBorderActiveHoverBrushKey)); return windowTitleBarButtonOuterBorderActiveHoverBrushKey; } }
        public static ResourceKey WindowTitleBarButtonInnerBorderActiveHoverBrushKey { get { if(windowTitleBarButtonInnerBorderActiveHoverBrushKey == null) windowTitleBarButtonInnerBorderActiveHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonInnerBorderActiveHoverBrushKey)); return windowTitleBarButtonInnerBorderActiveHoverBrushKey; } }
        public static ResourceKey WindowTitleBarButtonBackgroundActiveHoverBrushKey { get { if(windowTitleBarButtonBackgroundActiveHoverBrushKey == null) windowTitleBarButtonBackgroundActiveHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonBackgroundActiveHoverBrushKey)); return windowTitleBarButtonBackgroundActiveHoverBrushKey; } }
        public static ResourceKey WindowTitleBarButtonBackgroundActiveHoverHighlightBrushKey { get { if(windowTitleBarButtonBackgroundActiveHoverHighlightBrushKey == null) windowTitleBarButtonBackgroundActiveHoverHighlightBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonBackgroundActiveHoverHighlightBrushKey)); return windowTitleBarButtonBackgroundActiveHoverHighlightBrushKey; } }
        public static ResourceKey WindowTitleBarButtonForegroundActiveHoverBrushKey { get { if(windowTitleBarButtonForegroundActiveHoverBrushKey == null) windowTitleBarButtonForegroundActiveHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonForegroundActiveHoverBrushKey)); return windowTitleBarButtonForegroundActiveHoverBrushKey; } }
        public static ResourceKey WindowTitleBarButtonOuterBorderActiveNormalBrushKey { get { if(windowTitleBarButtonOuterBorderActiveNormalBrushKey == null) windowTitleBarButtonOuterBorderActiveNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonOuterBorderActiveNormalBrushKey)); return windowTitleBarButtonOuterBorderActiveNormalBrushKey; } }
        public static ResourceKey WindowTitleBarButtonInnerBorderActiveNormalBrushKey { get { if(windowTitleBarButtonInnerBorderActiveNormalBrushKey == null) windowTitleBarButtonInnerBorderActiveNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonInnerBorderActiveNormalBrushKey)); return windowTitleBarButtonInnerBorderActiveNormalBrushKey; } }
        public static ResourceKey WindowTitleBarButtonBackgroundActiveNormalBrushKey { get { if(windowTitleBarButtonBackgroundActiveNormalBrushKey == null) windowTitleBarButtonBackgroundActiveNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonBackgroundActiveNormalBrushKey)); return windowTitleBarButtonBackgroundActiveNormalBrushKey; } }
        public static ResourceKey WindowTitleBarButtonForegroundActiveNormalBrushKey { get { if(windowTitleBarButtonForegroundActiveNormalBrushKey == null) windowTitleBarButtonForegroundActiveNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonForegroundActiveNormalBrushKey)); return windowTitleBarButtonForegroundActiveNormalBrushKey; } }
        public static ResourceKey WindowTitleBarButtonOuterBorderActivePressedBrushKey { get { if(windowTitleBarButtonOuterBorderActivePressedBrushKey == null) windowTitleBarButtonOuterBorderActivePressedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonOuterBorderActivePressedBrushKey)); return windowTitleBarButtonOuterBorderActivePressedBrushKey; } }
        public static ResourceKey WindowTitleBarButtonInnerBorderActivePressedBrushKey { get { if(windowTitleBarButtonInnerBorderActivePressedBrushKey == null) windowTitleBarButtonInnerBorderActivePressedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonInnerBorderActivePressedBrushKey)); return windowTitleBarButtonInnerBorderActivePressedBrushKey; } }
        public static ResourceKey WindowTitleBarButtonBackgroundActivePressedBrushKey { get { if(windowTitleBarButtonBackgroundActivePressedBrushKey == null) windowTitleBarButtonBackgroundActivePressedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonBackgroundActivePressedBrushKey)); return windowTitleBarButtonBackgroundActivePressedBrushKey; } }
        public static ResourceKey WindowTitleBarButtonBackgroundActivePressedHighlightBrushKey { get { if(windowTitleBarButtonBackgroundActivePressedHighlightBrushKey == null) windowTitleBarButtonBackgroundActivePressedHighlightBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonBackgroundActivePressedHighlightBrushKey)); return windowTitleBarButtonBackgroundActivePressedHighlightBrushKey; } }
        public static ResourceKey WindowTitleBarButtonForegroundActivePressedBrushKey { get { if(windowTitleBarButtonForegroundActivePressedBrushKey == null) windowTitleBarButtonForegroundActivePressedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonForegroundActivePressedBrushKey)); return windowTitleBarButtonForegroundActivePressedBrushKey; } }
        /// <summary>
        /// Title bar button keys for the inactive window: Disabled, Hover and Normal only, so a
        /// template that shows a pressed state on an inactive window has no dedicated key to read.
        /// </summary>
        public static ResourceKey WindowTitleBarButtonOuterBorderInactiveDisabledBrushKey { get { if(windowTitleBarButtonOuterBorderInactiveDisabledBrushKey == null) windowTitleBarButtonOuterBorderInactiveDisabledBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonOuterBorderInactiveDisabledBrushKey)); return windowTitleBarButtonOuterBorderInactiveDisabledBrushKey; } }
        public static ResourceKey WindowTitleBarButtonInnerBorderInactiveDisabledBrushKey { get { if(windowTitleBarButtonInnerBorderInactiveDisabledBrushKey == null) windowTitleBarButtonInnerBorderInactiveDisabledBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonInnerBorderInactiveDisabledBrushKey)); return windowTitleBarButtonInnerBorderInactiveDisabledBrushKey; } }
        public static ResourceKey WindowTitleBarButtonBackgroundInactiveDisabledBrushKey { get { if(windowTitleBarButtonBackgroundInactiveDisabledBrushKey == null) windowTitleBarButtonBackgroundInactiveDisabledBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonBackgroundInactiveDisabledBrushKey)); return windowTitleBarButtonBackgroundInactiveDisabledBrushKey; } }
        public static ResourceKey WindowTitleBarButtonForegroundInactiveDisabledBrushKey { get { if(windowTitleBarButtonForegroundInactiveDisabledBrushKey == null) windowTitleBarButtonForegroundInactiveDisabledBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonForegroundInactiveDisabledBrushKey)); return windowTitleBarButtonForegroundInactiveDisabledBrushKey; } }
        public static ResourceKey WindowTitleBarButtonOuterBorderInactiveHoverBrushKey { get { if(windowTitleBarButtonOuterBorderInactiveHoverBrushKey == null) windowTitleBarButtonOuterBorderInactiveHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonOuterBorderInactiveHoverBrushKey)); return windowTitleBarButtonOuterBorderInactiveHoverBrushKey; } }
        public static ResourceKey WindowTitleBarButtonInnerBorderInactiveHoverBrushKey { get { if(windowTitleBarButtonInnerBorderInactiveHoverBrushKey == null) windowTitleBarButtonInnerBorderInactiveHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonInnerBorderInactiveHoverBrushKey)); return windowTitleBarButtonInnerBorderInactiveHoverBrushKey; } }
        public static ResourceKey WindowTitleBarButtonBackgroundInactiveHoverBrushKey { get { if(windowTitleBarButtonBackgroundInactiveHoverBrushKey == null) windowTitleBarButtonBackgroundInactiveHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonBackgroundInactiveHoverBrushKey)); return windowTitleBarButtonBackgroundInactiveHoverBrushKey; } }
        public static ResourceKey WindowTitleBarButtonBackgroundInactiveHoverHighlightBrushKey { get { if(windowTitleBarButtonBackgroundInactiveHoverHighlightBrushKey == null) windowTitleBarButtonBackgroundInactiveHoverHighlightBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonBackgroundInactiveHoverHighlightBrushKey)); return windowTitleBarButtonBackgroundInactiveHoverHighlightBrushKey; } }
        public static ResourceKey WindowTitleBarButtonForegroundInactiveHoverBrushKey { get { if(windowTitleBarButtonForegroundInactiveHoverBrushKey == null) windowTitleBarButtonForegroundInactiveHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonForegroundInactiveHoverBrushKey)); return windowTitleBarButtonForegroundInactiveHoverBrushKey; } }
        public static ResourceKey WindowTitleBarButtonOuterBorderInactiveNormalBrushKey { get { if(windowTitleBarButtonOuterBorderInactiveNormalBrushKey == null) windowTitleBarButtonOuterBorderInactiveNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonOuterBorderInactiveNormalBrushKey)); return windowTitleBarButtonOuterBorderInactiveNormalBrushKey; } }
        public static ResourceKey WindowTitleBarButtonInnerBorderInactiveNormalBrushKey { get { if(windowTitleBarButtonInnerBorderInactiveNormalBrushKey == null) windowTitleBarButtonInnerBorderInactiveNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonInnerBorderInactiveNormalBrushKey)); return windowTitleBarButtonInnerBorderInactiveNormalBrushKey; } }
        public static ResourceKey WindowTitleBarButtonBackgroundInactiveNormalBrushKey { get { if(windowTitleBarButtonBackgroundInactiveNormalBrushKey == null) windowTitleBarButtonBackgroundInactiveNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonBackgroundInactiveNormalBrushKey)); return windowTitleBarButtonBackgroundInactiveNormalBrushKey; } }
        public static ResourceKey WindowTitleBarButtonForegroundInactiveNormalBrushKey { get { if(windowTitleBarButtonForegroundInactiveNormalBrushKey == null) windowTitleBarButtonForegroundInactiveNormalBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonForegroundInactiveNormalBrushKey)); return windowTitleBarButtonForegroundInactiveNormalBrushKey; } }
        /// <summary>
        /// The Alternate title bar button keys begin here and repeat the layout of the set above,
        /// each identifier ending in "AlternateBrushKey". They are separate entries, so an
        /// alternate button style and the default one can be themed independently.
        /// </summary>
        public static ResourceKey WindowTitleBarButtonOuterBorderActiveDisabledAlternateBrushKey { get { if(windowTitleBarButtonOuterBorderActiveDisabledAlternateBrushKey == null) windowTitleBarButtonOuterBorderActiveDisabledAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonOuterBorderActiveDisabledAlternateBrushKey)); return windowTitleBarButtonOuterBorderActiveDisabledAlternateBrushKey; } }
        public static ResourceKey WindowTitleBarButtonInnerBorderActiveDisabledAlternateBrushKey { get { if(windowTitleBarButtonInnerBorderActiveDisabledAlternateBrushKey == null) windowTitleBarButtonInnerBorderActiveDisabledAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonInnerBorderActiveDisabledAlternateBrushKey)); return windowTitleBarButtonInnerBorderActiveDisabledAlternateBrushKey; } }
        public static ResourceKey WindowTitleBarButtonBackgroundActiveDisabledAlternateBrushKey { get { if(windowTitleBarButtonBackgroundActiveDisabledAlternateBrushKey == null) windowTitleBarButtonBackgroundActiveDisabledAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonBackgroundActiveDisabledAlternateBrushKey)); return windowTitleBarButtonBackgroundActiveDisabledAlternateBrushKey; } }
        public static ResourceKey WindowTitleBarButtonForegroundActiveDisabledAlternateBrushKey { get { if(windowTitleBarButtonForegroundActiveDisabledAlternateBrushKey == null) windowTitleBarButtonForegroundActiveDisabledAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonForegroundActiveDisabledAlternateBrushKey)); return windowTitleBarButtonForegroundActiveDisabledAlternateBrushKey; } }
        public static ResourceKey WindowTitleBarButtonOuterBorderActiveHoverAlternateBrushKey { get { if(windowTitleBarButtonOuterBorderActiveHoverAlternateBrushKey == null) windowTitleBarButtonOuterBorderActiveHoverAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonOuterBorderActiveHoverAlternateBrushKey)); return windowTitleBarButtonOuterBorderActiveHoverAlternateBrushKey; } }
        public static ResourceKey WindowTitleBarButtonInnerBorderActiveHoverAlternateBrushKey { get { if(windowTitleBarButtonInnerBorderActiveHoverAlternateBrushKey == null) windowTitleBarButtonInnerBorderActiveHoverAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonInnerBorderActiveHoverAlternateBrushKey)); return windowTitleBarButtonInnerBorderActiveHoverAlternateBrushKey; } }
        public static ResourceKey WindowTitleBarButtonBackgroundActiveHoverAlternateBrushKey { get { if(windowTitleBarButtonBackgroundActiveHoverAlternateBrushKey == null) windowTitleBarButtonBackgroundActiveHoverAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonBackgroundActiveHoverAlternateBrushKey)); return windowTitleBarButtonBackgroundActiveHoverAlternateBrushKey; } }
        public static ResourceKey WindowTitleBarButtonBackgroundActiveHoverHighlightAlternateBrushKey { get { if(windowTitleBarButtonBackgroundActiveHoverHighlightAlternateBrushKey == null) windowTitleBarButtonBackgroundActiveHoverHighlightAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonBackgroundActiveHoverHighlightAlternateBrushKey)); return windowTitleBarButtonBackgroundActiveHoverHighlightAlternateBrushKey; } }
        public static ResourceKey WindowTitleBarButtonForegroundActiveHoverAlternateBrushKey { get { if(windowTitleBarButtonForegroundActiveHoverAlternateBrushKey == null) windowTitleBarButtonForegroundActiveHoverAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonForegroundActiveHoverAlternateBrushKey)); return windowTitleBarButtonForegroundActiveHoverAlternateBrushKey; } }
        public static ResourceKey WindowTitleBarButtonOuterBorderActiveNormalAlternateBrushKey { get { if(windowTitleBarButtonOuterBorderActiveNormalAlternateBrushKey == null) windowTitleBarButtonOuterBorderActiveNormalAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonOuterBorderActiveNormalAlternateBrushKey)); return windowTitleBarButtonOuterBorderActiveNormalAlternateBrushKey; } }
        public static ResourceKey WindowTitleBarButtonInnerBorderActiveNormalAlternateBrushKey { get { if(windowTitleBarButtonInnerBorderActiveNormalAlternateBrushKey == null) windowTitleBarButtonInnerBorderActiveNormalAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonInnerBorderActiveNormalAlternateBrushKey)); return windowTitleBarButtonInnerBorderActiveNormalAlternateBrushKey; } }
        public static ResourceKey WindowTitleBarButtonBackgroundActiveNormalAlternateBrushKey { get { if(windowTitleBarButtonBackgroundActiveNormalAlternateBrushKey == null) windowTitleBarButtonBackgroundActiveNormalAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonBackgroundActiveNormalAlternateBrushKey)); return windowTitleBarButtonBackgroundActiveNormalAlternateBrushKey; } }
        public static ResourceKey WindowTitleBarButtonForegroundActiveNormalAlternateBrushKey { get { if(windowTitleBarButtonForegroundActiveNormalAlternateBrushKey == null) windowTitleBarButtonForegroundActiveNormalAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonForegroundActiveNormalAlternateBrushKey)); return windowTitleBarButtonForegroundActiveNormalAlternateBrushKey; } }
        public static ResourceKey WindowTitleBarButtonOuterBorderActivePressedAlternateBrushKey { get { if(windowTitleBarButtonOuterBorderActivePressedAlternateBrushKey == null) windowTitleBarButtonOuterBorderActivePressedAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonOuterBorderActivePressedAlternateBrushKey)); return windowTitleBarButtonOuterBorderActivePressedAlternateBrushKey; } }
        public static ResourceKey WindowTitleBarButtonInnerBorderActivePressedAlternateBrushKey { get { if(windowTitleBarButtonInnerBorderActivePressedAlternateBrushKey == null) windowTitleBarButtonInnerBorderActivePressedAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonInnerBorderActivePressedAlternateBrushKey)); return windowTitleBarButtonInnerBorderActivePressedAlternateBrushKey; } }
        public static ResourceKey WindowTitleBarButtonBackgroundActivePressedAlternateBrushKey { get { if(windowTitleBarButtonBackgroundActivePressedAlternateBrushKey == null) windowTitleBarButtonBackgroundActivePressedAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonBackgroundActivePressedAlternateBrushKey)); return windowTitleBarButtonBackgroundActivePressedAlternateBrushKey; } }
        public static ResourceKey WindowTitleBarButtonBackgroundActivePressedHighlightAlternateBrushKey { get { if(windowTitleBarButtonBackgroundActivePressedHighlightAlternateBrushKey == null) windowTitleBarButtonBackgroundActivePressedHighlightAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonBackgroundActivePressedHighlightAlternateBrushKey)); return windowTitleBarButtonBackgroundActivePressedHighlightAlternateBrushKey; } }
        public static ResourceKey WindowTitleBarButtonForegroundActivePressedAlternateBrushKey { get { if(windowTitleBarButtonForegroundActivePressedAlternateBrushKey == null) windowTitleBarButtonForegroundActivePressedAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonForegroundActivePressedAlternateBrushKey)); return windowTitleBarButtonForegroundActivePressedAlternateBrushKey; } }
        /// <summary>
        /// Inactive Alternate title bar button keys, again Disabled, Hover and Normal with no
        /// Pressed variant.
        /// </summary>
        public static ResourceKey WindowTitleBarButtonOuterBorderInactiveDisabledAlternateBrushKey { get { if(windowTitleBarButtonOuterBorderInactiveDisabledAlternateBrushKey == null) windowTitleBarButtonOuterBorderInactiveDisabledAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonOuterBorderInactiveDisabledAlternateBrushKey)); return windowTitleBarButtonOuterBorderInactiveDisabledAlternateBrushKey; } }
        public static ResourceKey WindowTitleBarButtonInnerBorderInactiveDisabledAlternateBrushKey { get { if(windowTitleBarButtonInnerBorderInactiveDisabledAlternateBrushKey == null) windowTitleBarButtonInnerBorderInactiveDisabledAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonInnerBorderInactiveDisabledAlternateBrushKey)); return windowTitleBarButtonInnerBorderInactiveDisabledAlternateBrushKey; } }
        public static ResourceKey WindowTitleBarButtonBackgroundInactiveDisabledAlternateBrushKey { get { if(windowTitleBarButtonBackgroundInactiveDisabledAlternateBrushKey == null) windowTitleBarButtonBackgroundInactiveDisabledAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonBackgroundInactiveDisabledAlternateBrushKey)); return windowTitleBarButtonBackgroundInactiveDisabledAlternateBrushKey; } }
        public static ResourceKey WindowTitleBarButtonForegroundInactiveDisabledAlternateBrushKey { get { if(windowTitleBarButtonForegroundInactiveDisabledAlternateBrushKey == null) windowTitleBarButtonForegroundInactiveDisabledAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonForegroundInactiveDisabledAlternateBrushKey)); return windowTitleBarButtonForegroundInactiveDisabledAlternateBrushKey; } }
        public static ResourceKey WindowTitleBarButtonOuterBorderInactiveHoverAlternateBrushKey { get { if(windowTitleBarButtonOuterBorderInactiveHoverAlternateBrushKey == null) windowTitleBarButtonOuterBorderInactiveHoverAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonOuterBorderInactiveHoverAlternateBrushKey)); return windowTitleBarButtonOuterBorderInactiveHoverAlternateBrushKey; } }
        public static ResourceKey WindowTitleBarButtonInnerBorderInactiveHoverAlternateBrushKey { get { if(windowTitleBarButtonInnerBorderInactiveHoverAlternateBrushKey == null) windowTitleBarButtonInnerBorderInactiveHoverAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonInnerBorderInactiveHoverAlternateBrushKey)); return windowTitleBarButtonInnerBorderInactiveHoverAlternateBrushKey; } }
        public static ResourceKey WindowTitleBarButtonBackgroundInactiveHoverAlternateBrushKey { get { if(windowTitleBarButtonBackgroundInactiveHoverAlternateBrushKey == null) windowTitleBarButtonBackgroundInactiveHoverAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonBackgroundInactiveHoverAlternateBrushKey)); return windowTitleBarButtonBackgroundInactiveHoverAlternateBrushKey; } }
        public static ResourceKey WindowTitleBarButtonBackgroundInactiveHoverHighlightAlternateBrushKey { get { if(windowTitleBarButtonBackgroundInactiveHoverHighlightAlternateBrushKey == null) windowTitleBarButtonBackgroundInactiveHoverHighlightAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonBackgroundInactiveHoverHighlightAlternateBrushKey)); return windowTitleBarButtonBackgroundInactiveHoverHighlightAlternateBrushKey; } }
        public static ResourceKey WindowTitleBarButtonForegroundInactiveHoverAlternateBrushKey { get { if(windowTitleBarButtonForegroundInactiveHoverAlternateBrushKey == null) windowTitleBarButtonForegroundInactiveHoverAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonForegroundInactiveHoverAlternateBrushKey)); return windowTitleBarButtonForegroundInactiveHoverAlternateBrushKey; } }
        public static ResourceKey WindowTitleBarButtonOuterBorderInactiveNormalAlternateBrushKey { get { if(windowTitleBarButtonOuterBorderInactiveNormalAlternateBrushKey == null) windowTitleBarButtonOuterBorderInactiveNormalAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonOuterBorderInactiveNormalAlternateBrushKey)); return windowTitleBarButtonOuterBorderInactiveNormalAlternateBrushKey; } }
        public static ResourceKey WindowTitleBarButtonInnerBorderInactiveNormalAlternateBrushKey { get { if(windowTitleBarButtonInnerBorderInactiveNormalAlternateBrushKey == null) windowTitleBarButtonInnerBorderInactiveNormalAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonInnerBorderInactiveNormalAlternateBrushKey)); return windowTitleBarButtonInnerBorderInactiveNormalAlternateBrushKey; } }
        public static ResourceKey WindowTitleBarButtonBackgroundInactiveNormalAlternateBrushKey { get { if(windowTitleBarButtonBackgroundInactiveNormalAlternateBrushKey == null) windowTitleBarButtonBackgroundInactiveNormalAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonBackgroundInactiveNormalAlternateBrushKey)); return windowTitleBarButtonBackgroundInactiveNormalAlternateBrushKey; } }
        public static ResourceKey WindowTitleBarButtonForegroundInactiveNormalAlternateBrushKey { get { if(windowTitleBarButtonForegroundInactiveNormalAlternateBrushKey == null) windowTitleBarButtonForegroundInactiveNormalAlternateBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonForegroundInactiveNormalAlternateBrushKey)); return windowTitleBarButtonForegroundInactiveNormalAlternateBrushKey; } }
        /// <summary>
        /// Window workspace background key, identifier "WindowWorkspaceBackgroundBrushKey".
        /// </summary>
        public static ResourceKey WindowWorkspaceBackgroundBrushKey { get { if(windowWorkspaceBackgroundBrushKey == null) windowWorkspaceBackgroundBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowWorkspaceBackgroundBrushKey)); return windowWorkspaceBackgroundBrushKey; } }
    
        /// <summary>
        /// Application button Hover and Pressed keys, completing the Normal keys read near the top
        /// of the property list.
        /// </summary>
        public static ResourceKey ApplicationButtonOuterBorderHoverBrushKey { get { if(applicationButtonOuterBorderHoverBrushKey == null) applicationButtonOuterBorderHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ApplicationButtonOuterBorderHoverBrushKey)); return applicationButtonOuterBorderHoverBrushKey; } }
        public static ResourceKey ApplicationButtonInnerBorderHoverBrushKey { get { if(applicationButtonInnerBorderHoverBrushKey == null) applicationButtonInnerBorderHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ApplicationButtonInnerBorderHoverBrushKey)); return applicationButtonInnerBorderHoverBrushKey; } }
        public static ResourceKey ApplicationButtonOuterBackgroundHoverBrushKey { get { if(applicationButtonOuterBackgroundHoverBrushKey == null) applicationButtonOuterBackgroundHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ApplicationButtonOuterBackgroundHoverBrushKey)); return applicationButtonOuterBackgroundHoverBrushKey; } }
        public static ResourceKey ApplicationButtonInnerBackgroundHoverBrushKey { get { if(applicationButtonInnerBackgroundHoverBrushKey == null) applicationButtonInnerBackgroundHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ApplicationButtonInnerBackgroundHoverBrushKey)); return applicationButtonInnerBackgroundHoverBrushKey; } }
        public static ResourceKey ApplicationButtonOuterBorderPressedBrushKey { get { if(applicationButtonOuterBorderPressedBrushKey == null) applicationButtonOuterBorderPressedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ApplicationButtonOuterBorderPressedBrushKey)); return applicationButtonOuterBorderPressedBrushKey; } }
        public static ResourceKey ApplicationButtonInnerBorderPressedBrushKey { get { if(applicationButtonInnerBorderPressedBrushKey == null) applicationButtonInnerBorderPressedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ApplicationButtonInnerBorderPressedBrushKey)); return applicationButtonInnerBorderPressedBrushKey; } }
        public static ResourceKey ApplicationButtonOuterBackgroundPressedBrushKey { get { if(applicationButtonOuterBackgroundPressedBrushKey == null) applicationButtonOuterBackgroundPressedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ApplicationButtonOuterBackgroundPressedBrushKey)); return applicationButtonOuterBackgroundPressedBrushKey; } }
        public static ResourceKey ApplicationButtonInnerBackgroundPressedBrushKey { get { if(applicationButtonInnerBackgroundPressedBrushKey == null) applicationButtonInnerBackgroundPressedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ApplicationButtonInnerBackgroundPressedBrushKey)); return applicationButtonInnerBackgroundPressedBrushKey; } }
        /// <summary>
        /// Footer button Pressed keys, then the context menu and contextual tab group keys declared
        /// in the same run of fields.
        /// </summary>
        public static ResourceKey ApplicationMenuFooterButtonBorderPressedBrushKey { get { if(applicationMenuFooterButtonBorderPressedBrushKey == null) applicationMenuFooterButtonBorderPressedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ApplicationMenuFooterButtonBorderPressedBrushKey)); return applicationMenuFooterButtonBorderPressedBrushKey; } }
        public static ResourceKey ApplicationMenuFooterButtonBackgroundPressedBrushKey { get { if(applicationMenuFooterButtonBackgroundPressedBrushKey == null) applicationMenuFooterButtonBackgroundPressedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ApplicationMenuFooterButtonBackgroundPressedBrushKey)); return applicationMenuFooterButtonBackgroundPressedBrushKey; } }
        public static ResourceKey ContextMenuOuterBorderBrushKey { get { if(contextMenuOuterBorderBrushKey == null) contextMenuOuterBorderBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ContextMenuOuterBorderBrushKey)); return contextMenuOuterBorderBrushKey; } }
        public static ResourceKey ContextMenuInnerBorderBrushKey { get { if(contextMenuInnerBorderBrushKey == null) contextMenuInnerBorderBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ContextMenuInnerBorderBrushKey)); return contextMenuInnerBorderBrushKey; } }
        public static ResourceKey ContextMenuBackgroundBrushKey { get { if(contextMenuBackgroundBrushKey == null) contextMenuBackgroundBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ContextMenuBackgroundBrushKey)); return contextMenuBackgroundBrushKey; } }
        public static ResourceKey ContextualTabGroupBackgroundBrushKey { get { if(contextualTabGroupBackgroundBrushKey == null) contextualTabGroupBackgroundBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ContextualTabGroupBackgroundBrushKey)); return contextualTabGroupBackgroundBrushKey; } }
        public static ResourceKey ContextualTabGroupSeparatorAboveBrushKey { get { if(contextualTabGroupSeparatorAboveBrushKey == null) contextualTabGroupSeparatorAboveBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ContextualTabGroupSeparatorAboveBrushKey)); return contextualTabGroupSeparatorAboveBrushKey; } }
        public static ResourceKey ContextualTabGroupSeparatorBelowBrushKey { get { if(contextualTabGroupSeparatorBelowBrushKey == null) contextualTabGroupSeparatorBelowBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ContextualTabGroupSeparatorBelowBrushKey)); return contextualTabGroupSeparatorBelowBrushKey; } }
        /// <summary>
        /// Ribbon control state keys. Large and Small backgrounds are separate keys for each state,
        /// so a control picks the size-specific entry itself; for example, a pressed large control
        /// would read RibbonControlLargeBackgroundPressedBrushKey and, where used,
        /// RibbonControlLargeRadialBackgroundPressedBrushKey.
        /// </summary>
        public static ResourceKey RibbonControlOuterBorderHoverBrushKey { get { if(ribbonControlOuterBorderHoverBrushKey == null) ribbonControlOuterBorderHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlOuterBorderHoverBrushKey)); return ribbonControlOuterBorderHoverBrushKey; } }
        public static ResourceKey RibbonControlInnerBorderHoverBrushKey { get { if(ribbonControlInnerBorderHoverBrushKey == null) ribbonControlInnerBorderHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlInnerBorderHoverBrushKey)); return ribbonControlInnerBorderHoverBrushKey; } }
        public static ResourceKey RibbonControlLargeBackgroundHoverBrushKey { get { if(ribbonControlLargeBackgroundHoverBrushKey == null) ribbonControlLargeBackgroundHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlLargeBackgroundHoverBrushKey)); return ribbonControlLargeBackgroundHoverBrushKey; } }
        public static ResourceKey RibbonControlSmallBackgroundHoverBrushKey { get { if(ribbonControlSmallBackgroundHoverBrushKey == null) ribbonControlSmallBackgroundHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlSmallBackgroundHoverBrushKey)); return ribbonControlSmallBackgroundHoverBrushKey; } }
        /// <summary>
        /// The SemiHover properties are the only state here with background keys but no border
        /// keys, so a semi-hovered control gets its borders from elsewhere.
        /// </summary>
        public static ResourceKey RibbonControlLargeBackgroundSemiHoverBrushKey { get { if(ribbonControlLargeBackgroundSemiHoverBrushKey == null) ribbonControlLargeBackgroundSemiHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlLargeBackgroundSemiHoverBrushKey)); return ribbonControlLargeBackgroundSemiHoverBrushKey; } }
        public static ResourceKey RibbonControlSmallBackgroundSemiHoverBrushKey { get { if(ribbonControlSmallBackgroundSemiHoverBrushKey == null) ribbonControlSmallBackgroundSemiHoverBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlSmallBackgroundSemiHoverBrushKey)); return ribbonControlSmallBackgroundSemiHoverBrushKey; } }
        public static ResourceKey RibbonControlOuterBorderPressedBrushKey { get { if(ribbonControlOuterBorderPressedBrushKey == null) ribbonControlOuterBorderPressedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlOuterBorderPressedBrushKey)); return ribbonControlOuterBorderPressedBrushKey; } }
        public static ResourceKey RibbonControlInnerBorderPressedBrushKey { get { if(ribbonControlInnerBorderPressedBrushKey == null) ribbonControlInnerBorderPressedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlInnerBorderPressedBrushKey)); return ribbonControlInnerBorderPressedBrushKey; } }
        public static ResourceKey RibbonControlLargeBackgroundPressedBrushKey { get { if(ribbonControlLargeBackgroundPressedBrushKey == null) ribbonControlLargeBackgroundPressedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlLargeBackgroundPressedBrushKey)); return ribbonControlLargeBackgroundPressedBrushKey; } }
        public static ResourceKey RibbonControlLargeRadialBackgroundPressedBrushKey { get { if(ribbonControlLargeRadialBackgroundPressedBrushKey == null) ribbonControlLargeRadialBackgroundPressedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlLargeRadialBackgroundPressedBrushKey)); return ribbonControlLargeRadialBackgroundPressedBrushKey; } }
        public static ResourceKey RibbonControlSmallBackgroundPressedBrushKey { get { if(ribbonControlSmallBackgroundPressedBrushKey == null) ribbonControlSmallBackgroundPressedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlSmallBackgroundPressedBrushKey)); return ribbonControlSmallBackgroundPressedBrushKey; } }
        public static ResourceKey RibbonControlSmallRadialBackgroundPressedBrushKey { get { if(ribbonControlSmallRadialBackgroundPressedBrushKey == null) ribbonControlSmallRadialBackgroundPressedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlSmallRadialBackgroundPressedBrushKey)); return ribbonControlSmallRadialBackgroundPressedBrushKey; } }
        /// <summary>
        /// PopupOpen keys mirror the Pressed set exactly, six properties covering borders plus
        /// linear and radial backgrounds for both sizes.
        /// </summary>
        public static ResourceKey RibbonControlOuterBorderPopupOpenBrushKey { get { if(ribbonControlOuterBorderPopupOpenBrushKey == null) ribbonControlOuterBorderPopupOpenBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlOuterBorderPopupOpenBrushKey)); return ribbonControlOuterBorderPopupOpenBrushKey; } }
        public static ResourceKey RibbonControlInnerBorderPopupOpenBrushKey { get { if(ribbonControlInnerBorderPopupOpenBrushKey == null) ribbonControlInnerBorderPopupOpenBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlInnerBorderPopupOpenBrushKey)); return ribbonControlInnerBorderPopupOpenBrushKey; } }
        public static ResourceKey RibbonControlLargeBackgroundPopupOpenBrushKey { get { if(ribbonControlLargeBackgroundPopupOpenBrushKey == null) ribbonControlLargeBackgroundPopupOpenBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlLargeBackgroundPopupOpenBrushKey)); return ribbonControlLargeBackgroundPopupOpenBrushKey; } }
        public static ResourceKey RibbonControlLargeRadialBackgroundPopupOpenBrushKey { get { if(ribbonControlLargeRadialBackgroundPopupOpenBrushKey == null) ribbonControlLargeRadialBackgroundPopupOpenBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlLargeRadialBackgroundPopupOpenBrushKey)); return ribbonControlLargeRadialBackgroundPopupOpenBrushKey; } }
        public static ResourceKey RibbonControlSmallBackgroundPopupOpenBrushKey { get { if(ribbonControlSmallBackgroundPopupOpenBrushKey == null) ribbonControlSmallBackgroundPopupOpenBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlSmallBackgroundPopupOpenBrushKey)); return ribbonControlSmallBackgroundPopupOpenBrushKey; } }
        public static ResourceKey RibbonControlSmallRadialBackgroundPopupOpenBrushKey { get { if(ribbonControlSmallRadialBackgroundPopupOpenBrushKey == null) ribbonControlSmallRadialBackgroundPopupOpenBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlSmallRadialBackgroundPopupOpenBrushKey)); return ribbonControlSmallRadialBackgroundPopupOpenBrushKey; } }
        /// <summary>
        /// Selected, HoverSelected and Disabled keys, four each: outer border, inner border and
        /// Large and Small backgrounds.
        /// </summary>
        public static ResourceKey RibbonControlOuterBorderSelectedBrushKey { get { if(ribbonControlOuterBorderSelectedBrushKey == null) ribbonControlOuterBorderSelectedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlOuterBorderSelectedBrushKey)); return ribbonControlOuterBorderSelectedBrushKey; } }
        public static ResourceKey RibbonControlInnerBorderSelectedBrushKey { get { if(ribbonControlInnerBorderSelectedBrushKey == null) ribbonControlInnerBorderSelectedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlInnerBorderSelectedBrushKey)); return ribbonControlInnerBorderSelectedBrushKey; } }
        public static ResourceKey RibbonControlLargeBackgroundSelectedBrushKey { get { if(ribbonControlLargeBackgroundSelectedBrushKey == null) ribbonControlLargeBackgroundSelectedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlLargeBackgroundSelectedBrushKey)); return ribbonControlLargeBackgroundSelectedBrushKey; } }
        public static ResourceKey RibbonControlSmallBackgroundSelectedBrushKey { get { if(ribbonControlSmallBackgroundSelectedBrushKey == null) ribbonControlSmallBackgroundSelectedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlSmallBackgroundSelectedBrushKey)); return ribbonControlSmallBackgroundSelectedBrushKey; } }
        public static ResourceKey RibbonControlOuterBorderHoverSelectedBrushKey { get { if(ribbonControlOuterBorderHoverSelectedBrushKey == null) ribbonControlOuterBorderHoverSelectedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlOuterBorderHoverSelectedBrushKey)); return ribbonControlOuterBorderHoverSelectedBrushKey; } }
        public static ResourceKey RibbonControlInnerBorderHoverSelectedBrushKey { get { if(ribbonControlInnerBorderHoverSelectedBrushKey == null) ribbonControlInnerBorderHoverSelectedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlInnerBorderHoverSelectedBrushKey)); return ribbonControlInnerBorderHoverSelectedBrushKey; } }
        public static ResourceKey RibbonControlLargeBackgroundHoverSelectedBrushKey { get { if(ribbonControlLargeBackgroundHoverSelectedBrushKey == null) ribbonControlLargeBackgroundHoverSelectedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlLargeBackgroundHoverSelectedBrushKey)); return ribbonControlLargeBackgroundHoverSelectedBrushKey; } }
        public static ResourceKey RibbonControlSmallBackgroundHoverSelectedBrushKey { get { if(ribbonControlSmallBackgroundHoverSelectedBrushKey == null) ribbonControlSmallBackgroundHoverSelectedBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlSmallBackgroundHoverSelectedBrushKey)); return ribbonControlSmallBackgroundHoverSelectedBrushKey; } }
        public static ResourceKey RibbonControlOuterBorderDisabledBrushKey { get { if(ribbonControlOuterBorderDisabledBrushKey == null) ribbonControlOuterBorderDisabledBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlOuterBorderDisabledBrushKey)); return ribbonControlOuterBorderDisabledBrushKey; } }
        public static ResourceKey RibbonControlInnerBorderDisabledBrushKey { get { if(ribbonControlInnerBorderDisabledBrushKey == null) ribbonControlInnerBorderDisabledBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlInnerBorderDisabledBrushKey)); return ribbonControlInnerBorderDisabledBrushKey; } }
        public static ResourceKey RibbonControlLargeBackgroundDisabledBrushKey { get { if(ribbonControlLargeBackgroundDisabledBrushKey == null) ribbonControlLargeBackgroundDisabledBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlLargeBackgroundDisabledBrushKey)); return ribbonControlLargeBackgroundDisabledBrushKey; } }
        public static ResourceKey RibbonControlSmallBackgroundDisabledBrushKey { get { if(ribbonControlSmallBackgroundDisabledBrushKey == null) ribbonControlSmallBackgroundDisabledBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(RibbonControlSmallBackgroundDisabledBrushKey)); return ribbonControlSmallBackgroundDisabledBrushKey; } }
    
        /// <summary>
        /// Base scroll bar track keys, the counterparts of the Alternate track keys read earlier.
        /// </summary>
        public static ResourceKey ScrollBarTrackBorderBrushKey { get { if(scrollBarTrackBorderBrushKey == null) scrollBarTrackBorderBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ScrollBarTrackBorderBrushKey)); return scrollBarTrackBorderBrushKey; } }
        public static ResourceKey ScrollBarTrackHorizontalBackgroundBrushKey { get { if(scrollBarTrackHorizontalBackgroundBrushKey == null) scrollBarTrackHorizontalBackgroundBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ScrollBarTrackHorizontalBackgroundBrushKey)); return scrollBarTrackHorizontalBackgroundBrushKey; } }
        public static ResourceKey ScrollBarTrackVerticalBackgroundBrushKey { get { if(scrollBarTrackVerticalBackgroundBrushKey == null) scrollBarTrackVerticalBackgroundBrushKey = new ComponentResourceKey(typeof(Ribbon), nameof(ScrollBarTrackVerticalBackgroundBrushKey)); return scrollBarTrackVerticalBackgroundBrushKey; } }
    
        /// <summary>
        /// A non-brush key built the same way as the brushes. The value a theme stores under it is
        /// not typed by the key, so readers must cast or convert whatever the lookup returns.
        /// </summary>
        public static ResourceKey IsClassicSystemThemeKey { get { if(isClassicSystemThemeKey == null) isClassicSystemThemeKey = new ComponentResourceKey(typeof(Ribbon), nameof(IsClassicSystemThemeKey)); return isClassicSystemThemeKey; } }
        /// <summary>
        /// Title bar font weight key, also a plain ComponentResourceKey; the stored value's type is
        /// set by the theme, not checked here.
        /// </summary>
        public static ResourceKey WindowTitleBarFontWeightKey { get { if(windowTitleBarFontWeightKey == null) windowTitleBarFontWeightKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarFontWeightKey)); return windowTitleBarFontWeightKey; } }
        /// <summary>
        /// Key for whether the title bar uses the system font; like the key above, only the
        /// identifier "WindowTitleBarUsesSystemFontKey" is defined here, not the stored value.
        /// </summary>
        public static ResourceKey WindowTitleBarUsesSystemFontKey { get { if(windowTitleBarUsesSystemFontKey == null) windowTitleBarUsesSystemFontKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarUsesSystemFontKey)); return windowTitleBarUsesSystemFontKey; } }
        /// <summary>
        /// Key for the title bar button style, with a separate alternate style key next, matching
        /// the two sets of title bar button brush keys.
        /// </summary>
        public static ResourceKey WindowTitleBarButtonStyleKey { get { if(windowTitleBarButtonStyleKey == null) windowTitleBarButtonStyleKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonStyleKey)); return windowTitleBarButtonStyleKey; } }
        /// <summary>
        /// Alternate title bar button style key, identifier
        /// "WindowTitleBarButtonAlternateStyleKey".
        /// </summary>
        public static ResourceKey WindowTitleBarButtonAlternateStyleKey { get { if(windowTitleBarButtonAlternateStyleKey == null) windowTitleBarButtonAlternateStyleKey = new ComponentResourceKey(typeof(Ribbon), nameof(WindowTitleBarButtonAlternateStyleKey)); return windowTitleBarButtonAlternateStyleKey; } }
        /// <summary>
        /// The stock contextual tab group colors are computed on every read and not cached. Color
        /// is a struct, so each caller gets its own copy and changing it has no effect on later
        /// reads. Color.FromRgb sets alpha to 255, so this one comes back as A 255, R 114, G 169, B
        /// 184, fully opaque.
        /// </summary>
        public static Color ContextualTabGroupStockColorCyan { get => Color.FromRgb(114, 169, 184); }
        /// <summary>
        /// Like the cyan color, a fresh opaque value on each read: A 255, R 108, G 185, B 84.
        /// </summary>
        public static Color ContextualTabGroupStockColorGreen { get => Color.FromRgb(108, 185, 84); }
        /// <summary>
        /// Opaque stock color returned as A 255, R 243, G 178, B 24.
        /// </summary>
        public static Color ContextualTabGroupStockColorOrange { get => Color.FromRgb(243, 178, 24); }
        /// <summary>
        /// Opaque stock color returned as A 255, R 153, G 124, B 185.
        /// </summary>
        public static Color ContextualTabGroupStockColorPurple { get => Color.FromRgb(153, 124, 185); }
        /// <summary>
        /// Opaque stock color returned as A 255, R 245, G 81, B 69.
        /// </summary>
        public static Color ContextualTabGroupStockColorRed { get => Color.FromRgb(245, 81, 69); }
        /// <summary>
        /// Opaque stock color returned as A 255, R 253, G 228, B 27; there are six stock colors in
        /// all, each exposed only as its own property.
        /// </summary>
        public static Color ContextualTabGroupStockColorYellow { get => Color.FromRgb(253, 228, 27); }
        /// <summary>
        /// Builds a new array of six tint groups on every read, each named by the enum member's
        /// ToString, for example "ScrollBar", and paired with Colors.Transparent, whose alpha is 0.
        /// Because the result is an array, the returned ICollection is read-only: calling Add or
        /// Remove on it throws NotSupportedException. Callers who need to edit the list must copy
        /// it first.
        /// </summary>
        [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Untinted")]
        public static ICollection<TintGroup> DefaultUntintedGroups { get => new[] { new TintGroup(RibbonTintGroupName.ApplicationButtonState.ToString(), Colors.Transparent), new TintGroup(RibbonTintGroupName.ApplicationMenuFooterButtonState.ToString(), Colors.Transparent), new TintGroup(RibbonTintGroupName.ContextMenu.ToString(), Colors.Transparent), new TintGroup(RibbonTintGroupName.ContextualTabGroup.ToString(), Colors.Transparent), new TintGroup(RibbonTintGroupName.RibbonControlState.ToString(), Colors.Transparent), new TintGroup(RibbonTintGroupName.ScrollBar.ToString(), Colors.Transparent) }; }
        /// <summary>
        /// Returns the same six groups as DefaultUntintedGroups plus Window, WindowTitleBarButton
        /// and WindowTitleBarButtonAlternate, nine in all, each again paired with
        /// Colors.Transparent. The two lists are written out separately, so adding a group to the
        /// default list does not add it here; both must be updated together.
        /// </summary>
        [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Untinted")]
        public static ICollection<TintGroup> SystemThemeUntintedGroups { get => new[] { new TintGroup(RibbonTintGroupName.ApplicationButtonState.ToString(), Colors.Transparent), new TintGroup(RibbonTintGroupName.ApplicationMenuFooterButtonState.ToString(), Colors.Transparent), new TintGroup(RibbonTintGroupName.ContextMenu.ToString(), Colors.Transparent), new TintGroup(RibbonTintGroupName.ContextualTabGroup.ToString(), Colors.Transparent), new TintGroup(RibbonTintGroupName.RibbonControlState.ToString(), Colors.Transparent), new TintGroup(RibbonTintGroupName.ScrollBar.ToString(), Colors.Transparent), new TintGroup(RibbonTintGroupName.Window.ToString(), Colors.Transparent), new TintGroup(RibbonTintGroupName.WindowTitleBarButton.ToString(), Colors.Transparent), new TintGroup(RibbonTintGroupName.WindowTitleBarButtonAlternate.ToString(), Colors.Transparent) }; }
    
    }
}

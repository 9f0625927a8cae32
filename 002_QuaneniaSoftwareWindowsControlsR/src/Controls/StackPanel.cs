/*
 * A ribbon panel that lays out at most its first three children, either side by side in one row or
 * stacked in three equal-height bands. The choice follows ItemVariantSize, which
 * UpdateItemSizeState derives from VariantSize and ItemVariantBehavior: Large gives one row, and
 * Medium or Small gives the stack. That read-only property's change callback pushes the size into
 * every IVariantControl child, and its metadata triggers a new measure and arrange.
 * MeasureOverride, ArrangeOverride and OnRender each call AnalyzeChildrenEligibility and repeat
 * the same geometry, so content drawn through RibbonControlService.RenderChild lines up with the
 * arranged children.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Automation.Peers;
using QuaneniaSoftware.Windows.Controls.Ribbon.UI;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.Controls {
    public class StackPanel : Panel, QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives.IVariantControl {

        public static readonly DependencyProperty ContextProperty;
        /// <summary>
        /// Chooses how VariantSize maps to ItemVariantSize; each change reruns UpdateItemSizeState.
        /// </summary>
        public static readonly DependencyProperty ItemVariantBehaviorProperty;
        /// <summary>
        /// Read-only size handed to children; Large means a single row, anything else means stacked
        /// bands.
        /// </summary>
        public static readonly DependencyProperty ItemVariantSizeProperty;
        /// <summary>
        /// Only affects the vertical layout with one or two children, where it decides between
        /// top-aligned bands and a centred arrangement.
        /// </summary>
        public static readonly DependencyProperty RowAlignmentProperty;
        public static readonly DependencyProperty VariantSizeProperty;

        /// <summary>
        /// Kept private so only the panel itself, through UpdateItemSizeState, can set
        /// ItemVariantSize.
        /// </summary>
        private static readonly DependencyPropertyKey sItemVariantSizePropertyKey;

        /// <summary>
        /// Fills two arrays for the first up to three children: desired sizes, and the padded
        /// margins from RibbonControlService. With no children both arrays are empty. In vertical
        /// mode, each child with a nonzero padded width is widened to the widest one, so stacked
        /// items share one left offset; children with zero padded width keep zero. Example: padded
        /// widths 16, 0, 20 become 20, 0, 20.
        /// </summary>
        private void AnalyzeChildrenEligibility(bool isVertical, out Size[] marginSizes, out Size[] paddedMarginSizes) {
            marginSizes = new Size[Math.Min(3, this.Children.Count)];
            paddedMarginSizes = new Size[Math.Min(3, this.Children.Count)];
            double maxWidth = 0;
            for (int index = 0; index < Math.Min(3, this.Children.Count); index++) {
                // DesiredSize is only meaningful after Measure, so this must run after
                // MeasureOverride has measured these children.
                marginSizes[index] = this.Children[index].DesiredSize;
                paddedMarginSizes[index] = RibbonControlService.GetPaddedMargin(this.Children[index]);
                maxWidth = Math.Max(maxWidth, paddedMarginSizes[index].Width);
            }
            if (!isVertical)
                return;
            for (int index = 0; index < Math.Min(3, this.Children.Count); index++) {
                if (paddedMarginSizes[index].Width > 0)
                    paddedMarginSizes[index] = new Size(maxWidth, paddedMarginSizes[index].Height);
            }
        }

        /// <summary>
        /// Repaints only when the child supports external content and that content is currently
        /// being rendered, because OnRender draws that content for the panel.
        /// </summary>
        private void Child_IsEnabledChanged(object sender, DependencyPropertyChangedEventArgs e) {
            UIElement child = (UIElement)sender;
            if (!RibbonControlService.GetIsExternalContentSupported(child))
                return;
            if (!RibbonControlService.IsExternalContentBeingRendered(child))
                return;
            this.InvalidateVisual();
        }

        /// <summary>
        /// Runs when ItemVariantSize changes. It copies the new size into every IVariantControl
        /// child, not just the first three, and then updates each child's layout synchronously so
        /// the child reflects its new variant right away.
        /// </summary>
        private static void ChildVariantControl_VariantSizeChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) {
            StackPanel panel = (StackPanel)d;
            foreach (UIElement child in panel.Children) {
                QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives.IVariantControl variantControl = child as QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives.IVariantControl;
                if (variantControl != null) {
                    variantControl.VariantSize = panel.ItemVariantSize;
                    child.UpdateLayout();
                }
            }
        }

        /// <summary>
        /// Recomputes the item size whenever the behaviour changes.
        /// </summary>
        private static void ItemVariantBehaviorPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) {
            StackPanel panel = (StackPanel)d;
            panel.UpdateItemSizeState();
        }

        /// <summary>
        /// Recomputes the item size whenever the panel's own size changes.
        /// </summary>
        private static void VariantSizePropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) {
            StackPanel panel = (StackPanel)d;
            panel.UpdateItemSizeState();
        }

        /// <summary>
        /// Turns the behaviour into two thresholds and then compares VariantSize against them using
        /// the enum's numeric order. A size above both thresholds gives Large, one above only
        /// mediumThreshold gives Medium, and anything else gives Small. Example with Default: a
        /// VariantSize above Medium gives Large, one above Small but not above Medium gives Medium,
        /// and Small or lower gives Small.
        /// </summary>
        private void UpdateItemSizeState() {
            VariantSize largeThreshold, mediumThreshold;
            switch (this.ItemVariantBehavior) {
                case StackPanelItemVariantBehavior.LargeThenMediumWhenMedium:
                    largeThreshold = VariantSize.Medium;
                    mediumThreshold = VariantSize.Collapsed;
                    break;
                case StackPanelItemVariantBehavior.LargeThenMediumWhenSmall:
                    largeThreshold = VariantSize.Small;
                    mediumThreshold = VariantSize.Collapsed;
                    break;
                case StackPanelItemVariantBehavior.LargeThenSmallWhenMedium:
                    largeThreshold = VariantSize.Collapsed;
                    mediumThreshold = VariantSize.Medium;
                    break;
                case StackPanelItemVariantBehavior.LargeThenSmallWhenSmall:
                    largeThreshold = VariantSize.Collapsed;
                    mediumThreshold = VariantSize.Small;
                    break;
                case StackPanelItemVariantBehavior.MediumThenSmallWhenMedium:
                    largeThreshold = VariantSize.Large;
                    mediumThreshold = VariantSize.Medium;
                    break;
                case StackPanelItemVariantBehavior.MediumThenSmallWhenSmall:
                    largeThreshold = VariantSize.Large;
                    mediumThreshold = VariantSize.Small;
                    break;
                // With both thresholds at Collapsed, any VariantSize above Collapsed yields Large,
                // and Collapsed itself still falls through to Small.
                case StackPanelItemVariantBehavior.AlwaysLarge:
                    largeThreshold = VariantSize.Collapsed;
                    mediumThreshold = VariantSize.Collapsed;
                    break;
                // Any VariantSize above Collapsed but not above Large yields Medium.
                case StackPanelItemVariantBehavior.AlwaysMedium:
                    largeThreshold = VariantSize.Large;
                    mediumThreshold = VariantSize.Collapsed;
                    break;
                case StackPanelItemVariantBehavior.AlwaysSmall:
                    largeThreshold = VariantSize.Collapsed;
                    mediumThreshold = VariantSize.Large;
                    break;
                default:
                    largeThreshold = VariantSize.Medium;
                    mediumThreshold = VariantSize.Small;
                    break;
            }

            // mediumThreshold is checked first, so a size that is not above it is Small whatever
            // largeThreshold is.
            if (this.VariantSize > mediumThreshold) {
                if (this.VariantSize > largeThreshold)
                    this.ItemVariantSize = VariantSize.Large;
                else
                    this.ItemVariantSize = VariantSize.Medium;
            }
            else
                this.ItemVariantSize = VariantSize.Small;
        }

        /// <summary>
        /// Places the first three children with the same rules MeasureOverride used to size them,
        /// so both methods must change together.
        /// </summary>
        protected override Size ArrangeOverride(Size finalSize) {

            bool isVertical = (this.ItemVariantSize != VariantSize.Large);

            // Row mode. A child whose padded height is positive has that height plus one pixel
            // reserved above it, and the reserved space plus the child is centred vertically.
            // Example: final height 66, padded height 16, child height 22 gives y 17, then finalY
            // (66 - 39) / 2 + 17 = 30.5, which rounds up to 31.
            if (!isVertical) { 
                Size[] marginSizes, paddedMarginSizes;
                AnalyzeChildrenEligibility(isVertical, out marginSizes, out paddedMarginSizes);

                double x = 0;
                for (int index = 0; index < Math.Min(3, this.Children.Count); index++) {
                    double y = paddedMarginSizes[index].Height > 0 ? (paddedMarginSizes[index].Height + 1) : 0;
                    double finalY = (finalSize.Height - (y + marginSizes[index].Height)) / 2d + y;
                    this.Children[index].Arrange(new Rect(new Point(x, Math.Ceiling(finalY)), marginSizes[index]));

                    // Advances by the larger of the padded width and the desired width, so the
                    // padded area never overlaps the next child.
                    x += Math.Max(paddedMarginSizes[index].Width, marginSizes[index].Width);
                }

                // The width used is the sum of the advances, not the width offered.
                return new Size(x, finalSize.Height);
            }
            else {
                Size[] marginSizes, paddedMarginSizes;
                AnalyzeChildrenEligibility(isVertical, out marginSizes, out paddedMarginSizes);

                // The bands are always a third of the height, even when there are fewer than three
                // children.
                double height = finalSize.Height / 3d;
                int childCount = this.Children.Count;
                // Each child is centred in its own band and shifted right by its padded width;
                // children past the third are never arranged. Example: height 66 gives bands of
                // 22, and children 16 high land at 3, 25 and 47.
                if (childCount >= 3) {
                    this.Children[0].Arrange(new Rect(new Point(paddedMarginSizes[0].Width, Math.Ceiling((height - marginSizes[0].Height) / 2d)), marginSizes[0]));
                    this.Children[1].Arrange(new Rect(new Point(paddedMarginSizes[1].Width, Math.Ceiling(height + (height - marginSizes[1].Height) / 2d)), marginSizes[1]));
                    this.Children[2].Arrange(new Rect(new Point(paddedMarginSizes[2].Width, Math.Ceiling(2 * height + (height - marginSizes[2].Height) / 2d)), marginSizes[2]));

                    // Reports the widest offset-plus-child width over the three children.
                    return new Size(Math.Max(Math.Max(paddedMarginSizes[0].Width + marginSizes[0].Width, paddedMarginSizes[1].Width + marginSizes[1].Width), paddedMarginSizes[2].Width + marginSizes[2].Width), finalSize.Height);
                }
                else if (childCount == 2) {
                    // Top uses the first two bands unchanged. Otherwise both children move down by
                    // a ninth of the height, and the same gap is added again between them.
                    // Example: height 66 gives a band of 22 and y of about 7.33, so children 16
                    // high land at 11 and 40.
                    double y = (this.RowAlignment == StackPanelRowAlignment.Top ? 0 : Math.Max(0, height / 3d));

                    this.Children[0].Arrange(new Rect(new Point(paddedMarginSizes[0].Width, Math.Ceiling(y + (height - marginSizes[0].Height) / 2d)), marginSizes[0]));
                    this.Children[1].Arrange(new Rect(new Point(paddedMarginSizes[1].Width, Math.Ceiling(y + height + y + (height - marginSizes[1].Height) / 2d)), marginSizes[1]));

                    return new Size(Math.Max(paddedMarginSizes[0].Width + marginSizes[0].Width, paddedMarginSizes[1].Width + marginSizes[1].Width), finalSize.Height);
                }
                else if (childCount == 1) {
                    // A single child is centred in the first band for Top, and in the full height
                    // otherwise.
                    double y = (this.RowAlignment == StackPanelRowAlignment.Top ? (height - marginSizes[0].Height) / 2d : (finalSize.Height - marginSizes[0].Height) / 2d);

                    this.Children[0].Arrange(new Rect(new Point(paddedMarginSizes[0].Width, Math.Ceiling(y)), marginSizes[0]));

                    return new Size(paddedMarginSizes[0].Width + marginSizes[0].Width, finalSize.Height);
                }
                else
                    return new Size();
            }
        }

        /// <summary>
        /// Shares RibbonControlService.ContextProperty; on this panel it defaults to
        /// RibbonTabGroupItem.
        /// </summary>
        public ControlContext Context {
            get { return (ControlContext)this.GetValue(StackPanel.ContextProperty); }
            set { this.SetValue(StackPanel.ContextProperty, value); }
        }

        public StackPanelItemVariantBehavior ItemVariantBehavior {
            get { return (StackPanelItemVariantBehavior)this.GetValue(StackPanel.ItemVariantBehaviorProperty); }
            set { this.SetValue(StackPanel.ItemVariantBehaviorProperty, value); }
        }

        /// <summary>
        /// The setter uses the private key, because the public field is the read-only form of the
        /// property.
        /// </summary>
        public VariantSize ItemVariantSize {
            get { return (VariantSize)this.GetValue(StackPanel.ItemVariantSizeProperty); }
            private set { this.SetValue(StackPanel.sItemVariantSizePropertyKey, value); }
        }

        /// <summary>
        /// Children only get a finite width when the offered width is infinite; the replacement
        /// width grows with VariantSize's numeric value.
        /// </summary>
        protected override Size MeasureOverride(Size availableSize) {
            if (double.IsPositiveInfinity(availableSize.Width))
                availableSize.Width = 10000 + ((int)this.VariantSize * 1000);

            // Only the first three children are measured; AnalyzeChildrenEligibility below depends
            // on these desired sizes.
            for (int index = 0; index < Math.Min(3, this.Children.Count); index++)
                this.Children[index].Measure(availableSize);

            // Uses the same mode rule as ArrangeOverride and OnRender.
            bool isVertical = (this.ItemVariantSize != VariantSize.Large);

            if (!isVertical) {
                Size[] marginSizes, paddedMarginSizes;
                AnalyzeChildrenEligibility(isVertical, out marginSizes, out paddedMarginSizes);

                Size output = new Size(0, 0);
                // Width sums the same advances ArrangeOverride uses. Height is the tallest child
                // plus its reserved padded height and one pixel.
                for (int index = 0; index < Math.Min(3, this.Children.Count); index++) {
                    output.Width += Math.Max(paddedMarginSizes[index].Width, marginSizes[index].Width);
                    double y = paddedMarginSizes[index].Height > 0 ? paddedMarginSizes[index].Height + 1 : 0;
                    output.Height = Math.Max(output.Height, y + marginSizes[index].Height);
                }

                return output;
            }
            else {
                Size[] marginSizes, paddedMarginSizes;
                AnalyzeChildrenEligibility(isVertical, out marginSizes, out paddedMarginSizes);

                int childCount = this.Children.Count;
                // Asks for three times the tallest child's height, while ArrangeOverride simply
                // splits whatever height it is given into thirds. Two children ask for twice the
                // tallest, one child for its own height, and none for zero.
                if (childCount >= 3) {
                    double maxHeight = Math.Max(Math.Max(marginSizes[0].Height, marginSizes[1].Height), marginSizes[2].Height);
                    return new Size(Math.Max(Math.Max(paddedMarginSizes[0].Width + marginSizes[0].Width, paddedMarginSizes[1].Width + marginSizes[1].Width), paddedMarginSizes[2].Width + marginSizes[2].Width), maxHeight * 3);
                }
                else if (childCount == 2) {
                    double maxHeight = Math.Max(marginSizes[0].Height, marginSizes[1].Height);
                    return new Size(Math.Max(paddedMarginSizes[0].Width + marginSizes[0].Width, paddedMarginSizes[1].Width + marginSizes[1].Width), maxHeight * 2);
                }
                else if (childCount == 1)
                    return new Size(paddedMarginSizes[0].Width + marginSizes[0].Width, marginSizes[0].Height);
                else
                    return new Size(0, 0);
            }
        }

        /// <summary>
        /// Exposes the panel to UI Automation as a pane through the ribbon's shared peer.
        /// </summary>
        protected override AutomationPeer OnCreateAutomationPeer() {
            return new QuaneniaSoftware.Windows.Controls.Ribbon.Automation.Peers.RibbonControlAutomationPeer(this, AutomationControlType.Pane);
        }

        /// <summary>
        /// Draws each child's rendered content through RibbonControlService.RenderChild, using
        /// rectangles that mirror ArrangeOverride but span the full RenderSize width. In row mode
        /// the rectangle starts at the top of the centred block, without the reserved offset, and
        /// is as tall as the padded height. Example: height 66, padded height 16, child height 22
        /// gives a top of 13.5, rounded up to 14, so the strip covers 14 to 30 and the child starts
        /// at 31.
        /// </summary>
        protected override void OnRender(DrawingContext drawingContext) {
            base.OnRender(drawingContext);

            bool isVertical = (this.ItemVariantSize != VariantSize.Large);

            Size[] marginSizes, paddedMarginSizes;
            AnalyzeChildrenEligibility(isVertical, out marginSizes, out paddedMarginSizes);

            if (!isVertical) {
                double x = 0;
                for (int index = 0; index < Math.Min(3, this.Children.Count); index++) {
                    double y = paddedMarginSizes[index].Height > 0 ? (paddedMarginSizes[index].Height + 1) : 0;
                    double finalY = (this.RenderSize.Height - (y + marginSizes[index].Height)) / 2d;
                    RibbonControlService.RenderChild(drawingContext, this.Children[index], new Rect(x, Math.Ceiling(finalY), this.RenderSize.Width, paddedMarginSizes[index].Height));

                    x += Math.Max(paddedMarginSizes[index].Width, marginSizes[index].Width);
                }
            }
            else {
                // Uses the same band centres as ArrangeOverride, but starts at x 0 rather than at
                // the padded offset, and each rectangle is as tall as its child.
                double height = this.RenderSize.Height / 3d;
                int childCount = this.Children.Count;
                if (childCount >= 3) {
                    RibbonControlService.RenderChild(drawingContext, this.Children[0], new Rect(0, Math.Ceiling((height - marginSizes[0].Height) / 2d), this.RenderSize.Width, marginSizes[0].Height));
                    RibbonControlService.RenderChild(drawingContext, this.Children[1], new Rect(0, Math.Ceiling(height + (height - marginSizes[1].Height) / 2d), this.RenderSize.Width, marginSizes[1].Height));
                    RibbonControlService.RenderChild(drawingContext, this.Children[2], new Rect(0, Math.Ceiling(2 * height + (height - marginSizes[2].Height) / 2d), this.RenderSize.Width, marginSizes[2].Height));
                }
                else if (childCount == 2) {
                    double y = (this.RowAlignment == StackPanelRowAlignment.Top ? 0 : Math.Max(0, height / 3d));

                    RibbonControlService.RenderChild(drawingContext, this.Children[0], new Rect(0, Math.Ceiling(y + (height - marginSizes[0].Height) / 2d), this.RenderSize.Width, marginSizes[0].Height));
                    RibbonControlService.RenderChild(drawingContext, this.Children[1], new Rect(0, Math.Ceiling(y + height + y + (height - marginSizes[1].Height) / 2d), this.RenderSize.Width, marginSizes[1].Height));
                }
                else if (childCount == 1) {
                    double y = (this.RowAlignment == StackPanelRowAlignment.Top ? (height - marginSizes[0].Height) / 2d : (this.RenderSize.Height - marginSizes[0].Height) / 2d);
                    RibbonControlService.RenderChild(drawingContext, this.Children[0], new Rect(0, Math.Ceiling(y), this.RenderSize.Width, marginSizes[0].Height));
                }
            }
        }

        /// <summary>
        /// Gives each added IVariantControl the stack-panel item context and the current
        /// ItemVariantSize, since the change callback only reaches children present when the size
        /// changes. Removal detaches the same handler that was attached, which works because the
        /// delegates share one method and one target.
        /// </summary>
        protected override void OnVisualChildrenChanged(DependencyObject visualAdded, DependencyObject visualRemoved) {
            QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives.IVariantControl child = visualAdded as QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives.IVariantControl;
            if (child != null) {
                child.Context = ControlContext.RibbonTabGroupStackPanelItem;
                child.VariantSize = this.ItemVariantSize;
            }

            UIElement element = visualAdded as UIElement;
            if (element != null)
                element.IsEnabledChanged += new DependencyPropertyChangedEventHandler(this.Child_IsEnabledChanged);

            element = visualRemoved as UIElement;
            if (element != null)
                element.IsEnabledChanged -= new DependencyPropertyChangedEventHandler(this.Child_IsEnabledChanged);

            base.OnVisualChildrenChanged(visualAdded, visualRemoved);

            // All three passes are invalidated because size, placement and drawn content all
            // depend on which children are first.
            this.InvalidateMeasure();
            this.InvalidateArrange();
            this.InvalidateVisual();
        }

        /// <summary>
        /// Its metadata already affects measure, arrange and render, so no change callback is
        /// needed.
        /// </summary>
        public StackPanelRowAlignment RowAlignment {
            get { return (StackPanelRowAlignment)this.GetValue(StackPanel.RowAlignmentProperty); }
            set { this.SetValue(StackPanel.RowAlignmentProperty, value); }
        }

        /// <summary>
        /// Shares RibbonControlService.VariantSizeProperty with a default of Large; each change
        /// recomputes ItemVariantSize.
        /// </summary>
        public VariantSize VariantSize {
            get { return (VariantSize)this.GetValue(StackPanel.VariantSizeProperty); }
            set { this.SetValue(StackPanel.VariantSizeProperty, value); }
        }

        /// <summary>
        /// The key must be registered before ItemVariantSizeProperty is read from it.
        /// ItemVariantSize starts at Large and is only recomputed when VariantSize or
        /// ItemVariantBehavior changes, because nothing here calls UpdateItemSizeState at
        /// construction.
        /// </summary>
        static StackPanel() {
            sItemVariantSizePropertyKey = DependencyProperty.RegisterReadOnly("ItemVariantSize", typeof(VariantSize), typeof(StackPanel), new FrameworkPropertyMetadata(VariantSize.Large, FrameworkPropertyMetadataOptions.AffectsMeasure | FrameworkPropertyMetadataOptions.AffectsArrange, new PropertyChangedCallback(ChildVariantControl_VariantSizeChanged)));
            StackPanel.ContextProperty = RibbonControlService.ContextProperty.AddOwner(typeof(StackPanel), new FrameworkPropertyMetadata(ControlContext.RibbonTabGroupItem));
            StackPanel.ItemVariantBehaviorProperty = DependencyProperty.Register("ItemVariantBehavior", typeof(StackPanelItemVariantBehavior), typeof(StackPanel), new FrameworkPropertyMetadata(StackPanelItemVariantBehavior.Default, new PropertyChangedCallback(ItemVariantBehaviorPropertyChanged)));
            StackPanel.ItemVariantSizeProperty = sItemVariantSizePropertyKey.DependencyProperty;
            StackPanel.RowAlignmentProperty = DependencyProperty.Register("RowAlignment", typeof(StackPanelRowAlignment), typeof(StackPanel), new FrameworkPropertyMetadata(StackPanelRowAlignment.Top, FrameworkPropertyMetadataOptions.AffectsMeasure | FrameworkPropertyMetadataOptions.AffectsArrange | FrameworkPropertyMetadataOptions.AffectsRender));
            StackPanel.VariantSizeProperty = RibbonControlService.VariantSizeProperty.AddOwner(typeof(StackPanel), new FrameworkPropertyMetadata(VariantSize.Large, new PropertyChangedCallback(VariantSizePropertyChanged)));
        }
    }
}

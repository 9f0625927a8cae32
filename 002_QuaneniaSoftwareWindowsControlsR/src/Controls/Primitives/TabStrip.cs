using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Automation;
using System.Windows.Automation.Peers;
using System.Windows.Controls;
using System.Windows.Media.Animation;
using System.Diagnostics.CodeAnalysis;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives
{
	/// <summary>
	/// Represents a strip of tabs.
	/// </summary>
	public class TabStrip : ScrollableHorizontalSelector
	{
		private const int RecordIndex = 0;
		private const int RecordIsContextual = 1;
		private const int RecordMaxWidth = 2;
		private const int RecordReducedWidth = 3;
		private const int RecordMinPaddingWidth = 4;
		private const int RecordMinWidth = 5;

		[SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline")]
		static TabStrip()
		{
			AutomationProperties.NameProperty.OverrideMetadata(typeof(TabStrip), new FrameworkPropertyMetadata(""));

			EventManager.RegisterClassHandler(typeof(TabStrip), FrameworkElement.RequestBringIntoViewEvent, new RoutedEventHandler(TabStrip.OnTabRequestedForScroll));
		}

		/// <summary>
		/// Adjusts the Tab sizes to match the available space.
		/// </summary>
		/// <param name="availableWidth">The available width.</param>
		private void AdjustTabSizes(double availableWidth)
		{
			Tab tab;
			int j;
			double space;
			double[][] values = new double[Items.Count + 1][];
			int count = Items.Count;
			int firstContextualIndex = count;

			// The additional record holds the totals of all tabs
			values[count] = new double[7];
			values[count][RecordIndex] = Double.MaxValue;

			// First get the default sizes
			for (j = 0; j < count; j++)
			{
				tab = (Tab)Items[j];
				tab.Measure(new Size(1000, Double.PositiveInfinity));
				tab.UpdateLayout();

				if (tab.IsContextualTab)
					firstContextualIndex = Math.Min(firstContextualIndex, j);

				values[j] = new double[7];
				values[j][RecordIndex] = j;
				values[j][RecordIsContextual] = (tab.IsContextualTab ? 1 : 0);
				values[j][RecordMaxWidth] = tab.ResizeMaxWidth;
				values[j][RecordReducedWidth] = (tab.IsContextualTab ? tab.ResizeMaxWidth : tab.ResizeMaxWidthMinPadding);
				values[j][RecordMinPaddingWidth] = tab.ResizeMaxWidthMinPadding;
				values[j][RecordMinWidth] = tab.ResizeMinWidth;

				values[count][RecordMaxWidth] += values[j][RecordMaxWidth];
				values[count][RecordReducedWidth] += values[j][RecordReducedWidth];
				values[count][RecordMinPaddingWidth] += values[j][RecordMinPaddingWidth];
				values[count][RecordMinWidth] += values[j][RecordMinWidth];
			}

			MinContentWidth = values[count][RecordMinWidth];

			if (values[count][RecordMaxWidth] <= availableWidth)
			{
				// All tabs fit at their maximum width
				for (j = 0; j < count; j++)
				{
					tab = (Tab)Items[j];
					if (tab.LabelMargin != 12)
						tab.LabelMargin = 12;
					if (tab.SeparatorOpacity != 0)
						tab.SeparatorOpacity = 0;
					if (tab.Width != values[j][RecordMaxWidth])
						tab.Width = Math.Max(0, values[j][RecordMaxWidth]);
				}
			}
			else if (values[count][RecordReducedWidth] <= availableWidth)
			{
				// Spread the remaining space over the tabs before the contextual tabs
				space = (availableWidth - values[count][RecordReducedWidth]) / firstContextualIndex;
				for (j = 0; j < count; j++)
				{
					tab = (Tab)Items[j];
					if (j >= firstContextualIndex)
					{
						if (tab.LabelMargin != 12)
							tab.LabelMargin = 12;
						if (tab.SeparatorOpacity != 1 - (tab.LabelMargin - 4) / 8)
							tab.SeparatorOpacity = 1 - (tab.LabelMargin - 4) / 8;
						if (tab.Width != values[j][RecordMaxWidth])
							tab.Width = Math.Max(0, values[j][RecordMaxWidth]);
					}
					else
					{
						if (tab.LabelMargin != 4 + space / 2)
							tab.LabelMargin = 4 + space / 2;
						if (tab.SeparatorOpacity != 1 - (tab.LabelMargin - 4) / 8)
							tab.SeparatorOpacity = 1 - (tab.LabelMargin - 4) / 8;
						if (tab.Width != values[j][RecordReducedWidth] + space)
							tab.Width = Math.Max(0, values[j][RecordReducedWidth] + space);
					}
				}
			}
			else if ((values[count][RecordMinPaddingWidth] <= availableWidth) && (count - firstContextualIndex > 0))
			{
				// Spread the remaining space over the contextual tabs
				space = (availableWidth - values[count][RecordMinPaddingWidth]) / (count - firstContextualIndex);
				for (j = 0; j < count; j++)
				{
					tab = (Tab)Items[j];
					if (j >= firstContextualIndex)
					{
						if (tab.LabelMargin != 4 + space / 2)
							tab.LabelMargin = 4 + space / 2;
						if (tab.SeparatorOpacity != 1 - (tab.LabelMargin - 4) / 8)
							tab.SeparatorOpacity = 1 - (tab.LabelMargin - 4) / 8;
						if (tab.Width != values[j][RecordMinPaddingWidth] + space)
							tab.Width = Math.Max(0, values[j][RecordMinPaddingWidth] + space);
					}
					else
					{
						if (tab.LabelMargin != 4)
							tab.LabelMargin = 4;
						if (tab.SeparatorOpacity != 1 - (tab.LabelMargin - 4) / 8)
							tab.SeparatorOpacity = 1 - (tab.LabelMargin - 4) / 8;
						if (tab.Width != values[j][RecordMinPaddingWidth])
							tab.Width = Math.Max(0, values[j][RecordMinPaddingWidth]);
					}
				}
			}
			else if ((count >= 2) && (values[count][RecordMinWidth] <= availableWidth))
			{
				// Keep shrinking the widest tab until everything fits
				double excess = values[count][RecordMinPaddingWidth] - availableWidth;
				RecordWidthComparer comparer = new RecordWidthComparer();
				while (excess > 0)
				{
					Array.Sort(values, comparer);

					// Once the widest tab can't shrink any more, move on to the contextual tabs
					if ((values[1][RecordMinPaddingWidth] == values[1][RecordMinWidth]) && (!comparer.ContextualFirst))
					{
						comparer.ContextualFirst = true;
						Array.Sort(values, comparer);
					}

					space = values[1][RecordMinPaddingWidth] - values[2][RecordMinPaddingWidth];
					space = (space > 0 ? Math.Min(space, excess) : 1);

					values[1][RecordMinPaddingWidth] = values[1][RecordMinPaddingWidth] - space;
					excess -= space;
				}

				// Restore the original order
				Array.Sort(values, new RecordIndexComparer());

				for (j = 0; j < count; j++)
				{
					tab = (Tab)Items[j];
					if (tab.LabelMargin != 4)
						tab.LabelMargin = 4;
					if (tab.SeparatorOpacity != 1)
						tab.SeparatorOpacity = 1;
					if (tab.Width != values[j][RecordMinPaddingWidth])
						tab.Width = Math.Max(0, values[j][RecordMinPaddingWidth]);
				}
			}
			else
			{
				// Shrink all tabs to their minimum width
				for (j = 0; j < count; j++)
				{
					tab = (Tab)Items[j];
					if (tab.LabelMargin != 4)
						tab.LabelMargin = 4;
					if (tab.SeparatorOpacity != 1)
						tab.SeparatorOpacity = 1;
					if (tab.Width != values[j][RecordMinWidth])
						tab.Width = Math.Max(0, values[j][RecordMinWidth]);
				}
			}

			UpdateScrollState(availableWidth);
			IsMinContentWidth = (availableWidth <= MinContentWidth);
		}

		/// <summary>
		/// Called when the tab is requested for scrolling.
		/// </summary>
		private static void OnTabRequestedForScroll(object sender, RoutedEventArgs e)
		{
			TabStrip tabStrip = (TabStrip)sender;
			Tab tab = e.OriginalSource as Tab;
			if (tab == null)
				return;
			if (!(tabStrip.ActualWidth > 0))
				return;

			// Get the offset of the tab
			double tabOffset = 0;
			foreach (Tab item in tabStrip.Items)
			{
				if (item == tab)
					break;
				if (item.Visibility != Visibility.Collapsed)
					tabOffset += item.Width;
			}

			double visibleLeft = Math.Abs(tabStrip.ScrollOffset);
			double visibleRight = Math.Abs(tabStrip.ScrollOffset) + tabStrip.ActualWidth;
			double tabRight = tabOffset + tab.Width;
			double scrollOffset = tabStrip.TargetScrollOffset;

			if (tabRight > visibleRight)
				scrollOffset = -(tabRight - tabStrip.ActualWidth);
			if (tabOffset < visibleLeft)
				scrollOffset = -tabOffset;

			if (tabStrip.TargetScrollOffset == scrollOffset)
				return;

			tabStrip.ScrollToOffset(scrollOffset);
		}

		/// <summary>
		/// Positions child elements and determines a size for the control.
		/// </summary>
		/// <param name="arrangeBounds">The final area within the parent that the control should use to arrange itself and its children.</param>
		/// <returns>The actual size used.</returns>
		protected override Size ArrangeOverride(Size arrangeBounds)
		{
			// Adjust the tab sizes for proper display
			AdjustTabSizes(arrangeBounds.Width);

			return base.ArrangeOverride(arrangeBounds);
		}

		/// <summary>
		/// Provides an opportunity for a control to measure itself.
		/// </summary>
		/// <param name="availableSize">The size the control can use.</param>
		/// <returns>The desired size of the control.</returns>
		protected override Size MeasureOverride(Size availableSize)
		{
			// Adjust the tab sizes for proper display
			AdjustTabSizes(availableSize.Width);

			return base.MeasureOverride(availableSize);
		}

		protected override AutomationPeer OnCreateAutomationPeer()
		{
			return new QuaneniaSoftware.Windows.Controls.Ribbon.Automation.Peers.RibbonControlAutomationPeer(this, AutomationControlType.Tab);
		}

		/// <summary>
		/// Raises the <see cref="E:System.Windows.Controls.ItemsControl.ItemsChanged" /> event.
		/// </summary>
		/// <param name="e">The <see cref="T:System.Collections.Specialized.NotifyCollectionChangedEventArgs" /> that contains the event data.</param>
		protected override void OnItemsChanged(System.Collections.Specialized.NotifyCollectionChangedEventArgs e)
		{
			base.OnItemsChanged(e);

			AdjustTabSizes(ActualWidth);
		}

		/// <summary>
		/// Called when the size of the render area changes.
		/// </summary>
		/// <param name="sizeInfo">Details of the old and new size involved in the change.</param>
		protected override void OnRenderSizeChanged(SizeChangedInfo sizeInfo)
		{
			base.OnRenderSizeChanged(sizeInfo);

			Ribbon ribbon = this.TemplatedParent as Ribbon;
			if (ribbon != null)
				ribbon.UpdateHeaderOffset(false);
		}

		/// <summary>
		/// Compares tab records by their original index.
		/// </summary>
		private class RecordIndexComparer : IComparer
		{
			public int Compare(object x, object y)
			{
				double[] recordx = (double[])x;
				double[] recordy = (double[])y;
				return (
					recordx[RecordIndex].CompareTo(recordy[RecordIndex])
					);
			}
		}

		/// <summary>
		/// Compares tab records by width, largest first, grouping contextual tabs.
		/// </summary>
		private class RecordWidthComparer : IComparer
		{
			internal bool ContextualFirst;
			public int Compare(object x, object y)
			{
				double[] recordx = (double[])x;
				double[] recordy = (double[])y;

				if (recordx[RecordIsContextual] != recordy[RecordIsContextual])
				{
					if (recordx[RecordIsContextual] < recordy[RecordIsContextual])
						return (ContextualFirst ? 1 : -1);
					else
						return (ContextualFirst ? -1 : 1);
				}

				return -1 * recordx[RecordMinPaddingWidth].CompareTo(recordy[RecordMinPaddingWidth]);
			}
		}
	}
}

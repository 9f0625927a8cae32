namespace QuaneniaSoftware.Windows.Controls.Wizard.Themes
{
	using System.Windows;

	/// <summary>
	/// Represents the resource dictionary contents that are common among all themes.
	/// </summary>
	[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
	public abstract class WizardCommonDictionary : WizardBaseDictionary
	{
		private static ComponentResourceKey backgroundBrushKey;
		private static ComponentResourceKey buttonContainerBackgroundBrushKey;
		private static ComponentResourceKey buttonContainerBorderBrushKey;
		private static ComponentResourceKey pageBlankBackgroundBrushKey;
		private static ComponentResourceKey pageBlankHeaderBackgroundBrushKey;
		private static ComponentResourceKey pageExteriorBackgroundBrushKey;
		private static ComponentResourceKey pageExteriorBorderBrushKey;
		private static ComponentResourceKey pageExteriorHeaderBackgroundBrushKey;
		private static ComponentResourceKey pageInteriorBackgroundBrushKey;
		private static ComponentResourceKey pageInteriorBorderBrushKey;
		private static ComponentResourceKey pageInteriorHeaderBackgroundBrushKey;

		/// <summary>
		/// Gets the key for retrieving the background brush for the containing <see cref="Wizard"/>.
		/// </summary>
		public static ResourceKey BackgroundBrushKey
		{
			get
			{
				if (backgroundBrushKey == null)
					backgroundBrushKey = new ComponentResourceKey(typeof(Wizard), "BackgroundBrush");
				return backgroundBrushKey;
			}
		}

		/// <summary>
		/// Gets the key for retrieving the background brush for the containing button container.
		/// </summary>
		public static ResourceKey ButtonContainerBackgroundBrushKey
		{
			get
			{
				if (buttonContainerBackgroundBrushKey == null)
					buttonContainerBackgroundBrushKey = new ComponentResourceKey(typeof(Wizard), "ButtonContainerBackgroundBrush");
				return buttonContainerBackgroundBrushKey;
			}
		}

		/// <summary>
		/// Gets the key for retrieving the border brush for the containing button container.
		/// </summary>
		public static ResourceKey ButtonContainerBorderBrushKey
		{
			get
			{
				if (buttonContainerBorderBrushKey == null)
					buttonContainerBorderBrushKey = new ComponentResourceKey(typeof(Wizard), "ButtonContainerBorderBrush");
				return buttonContainerBorderBrushKey;
			}
		}

		/// <summary>
		/// Gets the key for retrieving the blank <see cref="Page"/> background brush for the blank <see cref="Page"/>.
		/// </summary>
		public static ResourceKey PageBlankBackgroundBrushKey
		{
			get
			{
				if (pageBlankBackgroundBrushKey == null)
					pageBlankBackgroundBrushKey = new ComponentResourceKey(typeof(Wizard), "PageBlankBackgroundBrush");
				return pageBlankBackgroundBrushKey;
			}
		}

		/// <summary>
		/// Gets the key for retrieving the blank <see cref="Page"/> header background brush for the blank <see cref="Page"/>.
		/// </summary>
		public static ResourceKey PageBlankHeaderBackgroundBrushKey
		{
			get
			{
				if (pageBlankHeaderBackgroundBrushKey == null)
					pageBlankHeaderBackgroundBrushKey = new ComponentResourceKey(typeof(Wizard), "PageBlankHeaderBackgroundBrush");
				return pageBlankHeaderBackgroundBrushKey;
			}
		}

		/// <summary>
		/// Gets the key for retrieving the exterior background brush for the exterior <see cref="Page"/>.
		/// </summary>
		public static ResourceKey PageExteriorBackgroundBrushKey
		{
			get
			{
				if (pageExteriorBackgroundBrushKey == null)
					pageExteriorBackgroundBrushKey = new ComponentResourceKey(typeof(Wizard), "PageExteriorBackgroundBrush");
				return pageExteriorBackgroundBrushKey;
			}
		}

		/// <summary>
		/// Gets the key for retrieving the border brush for both the interior and exterior <see cref="Page"/>.
		/// </summary>
		public static ResourceKey PageExteriorBorderBrushKey
		{
			get
			{
				if (pageExteriorBorderBrushKey == null)
					pageExteriorBorderBrushKey = new ComponentResourceKey(typeof(Wizard), "PageExteriorBorderBrush");
				return pageExteriorBorderBrushKey;
			}
		}

		/// <summary>
		/// Gets the key for retrieving the exterior header background brush for the exterior <see cref="Page"/>.
		/// </summary>
		public static ResourceKey PageExteriorHeaderBackgroundBrushKey
		{
			get
			{
				if (pageExteriorHeaderBackgroundBrushKey == null)
					pageExteriorHeaderBackgroundBrushKey = new ComponentResourceKey(typeof(Wizard), "PageExteriorHeaderBackgroundBrush");
				return pageExteriorHeaderBackgroundBrushKey;
			}
		}

		/// <summary>
		/// Gets the key for retrieving the interior background brush for the interior <see cref="Page"/>.
		/// </summary>
		public static ResourceKey PageInteriorBackgroundBrushKey
		{
			get
			{
				if (pageInteriorBackgroundBrushKey == null)
					pageInteriorBackgroundBrushKey = new ComponentResourceKey(typeof(Wizard), "PageInteriorBackgroundBrush");
				return pageInteriorBackgroundBrushKey;
			}
		}

		/// <summary>
		/// Gets the key for retrieving the border brush for the interior <see cref="Page"/>.
		/// </summary>
		public static ResourceKey PageInteriorBorderBrushKey
		{
			get
			{
				if (pageInteriorBorderBrushKey == null)
					pageInteriorBorderBrushKey = new ComponentResourceKey(typeof(Wizard), "PageInteriorBorderBrush");
				return pageInteriorBorderBrushKey;
			}
		}

		/// <summary>
		/// Gets the key for retrieving the interior header background brush for the interior <see cref="Page"/>.
		/// </summary>
		public static ResourceKey PageInteriorHeaderBackgroundBrushKey
		{
			get
			{
				if (pageInteriorHeaderBackgroundBrushKey == null)
					pageInteriorHeaderBackgroundBrushKey = new ComponentResourceKey(typeof(Wizard), "PageInteriorHeaderBackgroundBrush");
				return pageInteriorHeaderBackgroundBrushKey;
			}
		}
	}
}

// Types of the global namespace that the ribbon's code names but its source lacks: the obfuscator's
// string table (Module), two renamed helpers (RibbonFonts, IScreenTipCommandSource) and the window interop (RibbonWindowInterop).
using System;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;

/// <summary>
/// The obfuscator's string table. The encoded texts stay as they are: <see cref="a"/> hands back the
/// text it is given and decodes nothing.
/// </summary>
internal static class Module {
	internal static string a(string text, int key) {
		return text;
	}
}

/// <summary>Tells whether the ribbon's smaller UI font applies (the system has the Segoe UI font).</summary>
internal static class RibbonFonts {
	internal static bool HasSegoeUI() {
		return QuaneniaSoftware.Windows.Controls.Ribbon.Ribbon.SystemHasSegoeUIFont;
	}
}

/// <summary>An element whose screen tip may come from its command.</summary>
internal interface IScreenTipCommandSource {
	ICommand Command { get; }
}

/// <summary>
/// The Win32 side of <see cref="QuaneniaSoftware.Windows.Controls.Ribbon.RibbonWindow"/>. Glass is not
/// used, so the window keeps its standard frame and the message handlers leave every message to it.
/// </summary>
internal static class RibbonWindowInterop {

	internal enum ResizeDirection {
		None,
		Left,
		Right,
		Top,
		TopLeft,
		TopRight,
		Bottom,
		BottomLeft,
		BottomRight,
	}

	internal static Point GetDpiScale(Visual visual) {
		PresentationSource source = PresentationSource.FromVisual(visual);
		if ((source == null) || (source.CompositionTarget == null))
			return new Point(1, 1);
		Matrix matrix = source.CompositionTarget.TransformToDevice;
		return new Point(matrix.M11, matrix.M22);
	}

	internal static bool IsCompositionEnabled() { return false; }
	internal static bool CanDragFromMaximized() { return true; }
	internal static void ExtendFrameIntoClientArea(Window window, Thickness margin) { }
	internal static void ResetFrame(Window window) { }
	internal static void UpdateFrame(Window window) { }
	internal static void BeginResize(Window window, ResizeDirection direction) { }
	internal static void ShowSystemMenu(IntPtr windowHandle, Point screenLocation) { }

	internal static IntPtr OnSize(Window window, IntPtr hwnd, IntPtr wParam) { return IntPtr.Zero; }
	internal static IntPtr OnSetTextOrIcon(IntPtr hwnd, int msg, IntPtr wParam, IntPtr lParam, ref bool handled) { return IntPtr.Zero; }
	internal static IntPtr OnGetMinMaxInfo(Window window, IntPtr hwnd, IntPtr lParam, ref bool handled) { return IntPtr.Zero; }
	internal static IntPtr OnWindowPosChanged(Window window) { return IntPtr.Zero; }
	internal static IntPtr OnNcCalcSize(Window window, IntPtr wParam, IntPtr lParam, ref bool handled) { return IntPtr.Zero; }
	internal static IntPtr OnNcHitTest(Window window, IntPtr hwnd, IntPtr wParam, IntPtr lParam, ref bool handled) { return IntPtr.Zero; }
	internal static IntPtr OnNcActivate(IntPtr hwnd, IntPtr wParam, ref bool handled) { return IntPtr.Zero; }
	internal static IntPtr OnSizing(Window window, IntPtr lParam) { return IntPtr.Zero; }
	internal static IntPtr OnExitSizeMove(Window window) { return IntPtr.Zero; }
}

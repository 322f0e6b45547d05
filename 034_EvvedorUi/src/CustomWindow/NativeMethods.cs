using System;
using System.Runtime.InteropServices;

namespace Evvedor.Ui.CustomWindow
{
    /// <summary>
    /// Interop calls for window styling.
    /// </summary>
    internal static class NativeMethods
    {
        /// <summary>
        /// The Microsoft Windows function that retrieves a handle to the window menu (also known as the System menu or Control menu) for the specified window.
        /// </summary>
        /// <param name="hWnd">A handle to the window that owns a window menu.</param>
        /// <param name="bRevert">Specifies the action that has to be taken.</param>
        /// <returns>If the bRevert parameter is FALSE, the return value is a handle to a copy of the system menu. If the bRevert is parameter TRUE, the return value is <see cref="IntPtr.Zero"/>.</returns>
        [DllImport("user32.dll", SetLastError = true, CharSet = CharSet.Auto)]
        internal static extern IntPtr GetSystemMenu(IntPtr hWnd, bool bRevert);

        /// <summary>
        /// The Microsoft Windows function that displays a shortcut menu at the specified location. The shortcut menu can appear anywhere on the screen.
        /// </summary>
        /// <param name="hmenu">Specifies the menu that will be displayed.</param>
        /// <param name="fuFlags">Specifies various options that can be used to affect the position and behavior of a shortcut menu selection.</param>
        /// <param name="x">Specifies the horizontal position, in screen coordinates, of the pop-up menu.</param>
        /// <param name="y">Specifies the vertical position, in screen coordinates, of the pop-up menu.</param>
        /// <param name="hwnd">Specifies the window that owns the pop-up menu.</param>
        /// <param name="lptpm">A pointer to a TPMPARAMS structure that specifies an area of the screen the menu should not overlap.</param>
        /// <returns>Returns nonzero if the function succeeds, otherwise zero.</returns>
        [DllImport("user32.dll")]
        internal static extern int TrackPopupMenuEx(IntPtr hmenu, uint fuFlags, int x, int y, IntPtr hwnd, IntPtr lptpm);

        /// <summary>
        /// The Microsoft Windows function that places (posts) a message in the message queue associated with the thread that created the specified window and returns without waiting for the thread to process the message.
        /// </summary>
        /// <param name="hWnd">A handle to the window whose window procedure is to receive the message. The following values have special meanings.</param>
        /// <param name="Msg">The message to be posted.</param>
        /// <param name="wParam">Additional message-specific information.</param>
        /// <param name="lParam">Additional message-specific information.</param>
        /// <returns>If the function succeeds, the return value is nonzero. If the function fails, the return value is zero. </returns>
        [DllImport("user32.dll")]
        internal static extern IntPtr PostMessage(IntPtr hWnd, uint Msg, IntPtr wParam, IntPtr lParam);

        /// <summary>
        /// The Microsoft Windows function that enables, disables, or grays the specified menu item.
        /// </summary>
        /// <param name="hMenu">A handle to the menu.</param>
        /// <param name="uIDEnableItem">The menu item to be enabled, disabled, or grayed, as determined by the uEnable parameter. This parameter specifies an item in a menu bar, menu, or submenu.</param>
        /// <param name="uEnable">Controls the interpretation of the uIDEnableItem parameter and indicates whether the menu item is enabled, disabled, or grayed.</param>
        /// <returns>If the menu item was previously disabled, the return value is TRUE. If the menu item was previously enabled, the return value is FALSE. If the menu item does not exist, the return value is -1.</returns>
        /// See https://docs.microsoft.com/en-us/windows/win32/api/winuser/nf-winuser-enablemenuitem
        [DllImport("user32.dll")]
        internal static extern bool EnableMenuItem(IntPtr hMenu, uint uIDEnableItem, uint uEnable);
    }
}

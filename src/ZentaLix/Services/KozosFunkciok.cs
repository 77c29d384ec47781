/*
 * Common functions shared by the windows: an error message box over a window.
 */
using Avalonia.Controls;
using ZentaLix.Views;

namespace ZentaLix.Services;

public static class KozosFunkciok
{
    /// <summary>Shows the message in an error box over the owner; the caller does not wait for it.</summary>
    public static void MessageBox_hiba(Window owner, string message)
    {
        _ = MessageDialog.ShowAsync(owner, message, Loc.T("Error"));
    }
}

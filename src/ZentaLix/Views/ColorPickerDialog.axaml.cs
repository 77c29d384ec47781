/*
 * Shows a modal colour picker and returns the chosen colour, or null when cancelled. PickAsync
 * sets the alpha controls and the initial colour, then awaits ShowDialog; OnOk stores the result
 * before closing, so the awaited call can read it afterwards.
 */
using Avalonia.Controls;
using Avalonia.Interactivity;
using Avalonia.Media;
using System.Threading.Tasks;
using ZentaLix.Services;

namespace ZentaLix.Views;

public partial class ColorPickerDialog : Window
{
    private Color? _result;
    private bool _allowAlpha;

    public ColorPickerDialog()
    {
        InitializeComponent();
        Loc.Attach(this);
    }

    public static async Task<Color?> PickAsync(Window owner, Color initialColor, bool allowAlpha = false)
    {
        var dialog = new ColorPickerDialog { _allowAlpha = allowAlpha };
        dialog.Picker.IsAlphaVisible = allowAlpha;
        dialog.Picker.IsAlphaEnabled = allowAlpha;
        dialog.Picker.Color = initialColor;
        await dialog.ShowDialog(owner);
        return dialog._result;
    }

    private void OnOk(object? sender, RoutedEventArgs e)
    {
        var c = Picker.Color;
        // Without alpha, the colour is forced opaque: an alpha of 128 becomes 255, and R, G and B
        // are kept.
        _result = _allowAlpha ? c : Color.FromArgb(255, c.R, c.G, c.B);
        Close();
    }

    /// <summary>
    /// Closing here leaves _result unset, so PickAsync returns null.
    /// </summary>
    private void OnCancel(object? sender, RoutedEventArgs e) => Close();
}

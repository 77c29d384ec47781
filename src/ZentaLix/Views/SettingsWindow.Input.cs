/*
 * Handles input in the settings window: collapsible section headers, clickable toggle labels, the
 * titler and vMix address boxes, graphic cue buttons, and the refresh and speed boxes that apply
 * on Enter. The address handlers first compare the new text with the stored settings, so unchanged
 * text does nothing. A valid change goes through the main form, and then that device's list is
 * reloaded. Invalid input opens a dialog. A bad address is replaced by the stored value, while a
 * bad number is selected so it can be retyped.
 */
using Avalonia.Controls;
using Avalonia.Input;
using Avalonia.Interactivity;
using Avalonia.Layout;
using Avalonia.Media;
using Avalonia.Threading;
using System;
using System.Threading.Tasks;
using ZentaLix.Controls;
using ZentaLix.Services;

namespace ZentaLix.Views;

public partial class SettingsWindow : Window
{
    /// <summary>
    /// Links a header to the panel it shows or hides and to its arrow glyph; all three fields must
    /// be set before HeaderPressed runs, since panel and arrow are dereferenced without null
    /// checks.
    /// </summary>
    private sealed class PanelSectionMaker
    {
        public Border? header;
        public Control? panel;
        public TextBlock? arrow;

        internal void HeaderPressed(object? sender, PointerPressedEventArgs e)
        {
            if (!IsLeft(e, header))
            {
                return;
            }

            // The arrow is set from the new visibility, so ▼ means open and ▶ means closed.
            panel!.IsVisible = !panel.IsVisible;
            arrow!.Text = panel.IsVisible ? "▼" : "▶";
            e.Handled = true;
        }
    }

    /// <summary>
    /// Lets a click on a row's label flip its toggle; toggle must be set before LabelPressed runs.
    /// </summary>
    private sealed class ToggleRowMaker
    {
        public TextBlock? label;
        public CustomToggle? toggle;

        internal void LabelPressed(object? sender, PointerPressedEventArgs e)
        {
            if (!IsLeft(e, label))
            {
                return;
            }

            toggle!.IsChecked = !toggle.IsChecked;
            e.Handled = true;
        }
    }

    /// <summary>
    /// Returns early without doing anything if settings or the main form are not yet set.
    /// </summary>
    private async Task ApplyTitlerAddressAsync(string text)
    {
        if (_settings is null || _mainForm is null)
        {
            return;
        }

        string cleaned = TitlerApi.CleanAddress(text);
        // The cleaned text is written back before the comparison, so the box shows the normalized
        // form even when nothing changed.
        TextBoxTitlerAddress.Text = cleaned;
        if (cleaned == _settings.TitlerAddress)
        {
            return;
        }

        // Empty text skips validation, so clearing the box is accepted and passed to the main
        // form.
        if (cleaned.Length > 0 && !IsValidAddress(cleaned))
        {
            // The saved address comes back before the message opens: the box loses focus to the
            // message, and its LostFocus handler then finds nothing changed.
            TextBoxTitlerAddress.Text = _settings.TitlerAddress;
            await MessageDialog.ShowAsync(this, Loc.T("Invalid VU Titler address. Use for example: 192.168.1.10 or 192.168.1.10:5005"), Loc.T("Error"));
            return;
        }

        _mainForm.SetTitlerAddress(cleaned);
        // Templates are reloaded only after the new address has been set, so they come from that
        // address.
        await LoadTitlerTemplatesAsync();
    }

    private async Task ApplyVmixAddressAsync(string? text)
    {
        if (_settings is null || _mainForm is null)
        {
            return;
        }

        // The vMix text is only trimmed, and a null value counts as empty.
        string cleaned = (text ?? "").Trim();
        if (cleaned == _settings.VmixManualAddress)
        {
            return;
        }

        if (cleaned.Length > 0 && !IsValidAddress(cleaned))
        {
            TextBoxVmixIp.Text = _settings.VmixManualAddress;
            await MessageDialog.ShowAsync(this, Loc.T("Invalid vMix address. Use for example: 192.168.1.10 or 192.168.1.10:8088"), Loc.T("Error"));
            return;
        }

        _mainForm.SetVmixManualAddress(cleaned);
        await LoadVmixInputsAsync();
    }

    private async Task ApplyH2rCueAction(string action)
    {
        if (CuesCombobox.SelectedItem is not string selected || _mainForm is null)
        {
            return;
        }

        // The cue id is the first word of the selected item, and it is placed with the project id
        // and the action into the request path.
        string cueId = FirstWord(selected);
        string url = $"http://127.0.0.1:4001/api/{_mainForm.H2RprojektID}/graphic/{cueId}/{action}";
        // Any request failure, including the two-second client timeout, is caught and ignored, and
        // no message is shown.
        try
        {
            using var r = await HttpClients.H2R.PostAsync(url, null);
        }
        catch
        {
        }
    }

    private async void BackgroundRefresh_KeyDown(object? sender, KeyEventArgs e)
    {
        if (e.Key != Key.Enter)
        {
            return;
        }

        // Enter is marked handled before parsing, so it goes no further even when the input is
        // rejected.
        e.Handled = true;
        // Only whole numbers parse here; for example "1.5" fails and opens the error dialog.
        if (int.TryParse(TextBoxBackgroundRefresh.Text, out int refresh))
        {
            ApplyBackgroundRefresh(refresh);
            return;
        }

        await MessageDialog.ShowAsync(this, Loc.T("Invalid number format."), Loc.T("Error"));
        TextBoxBackgroundRefresh.SelectAll();
        TextBoxBackgroundRefresh.Focus(NavigationMethod.Unspecified);
    }

    private async void TimerSpeed_KeyDown(object? sender, KeyEventArgs e)
    {
        if (e.Key != Key.Enter)
        {
            return;
        }

        e.Handled = true;
        // Parsing is left to TryParseDouble, and its result is applied only when it succeeds.
        if (TryParseDouble(TextBoxTimerSpeed.Text, out double speed))
        {
            ApplyTimerSpeed(speed);
            return;
        }

        await MessageDialog.ShowAsync(this, Loc.T("Invalid number format."), Loc.T("Error"));
        TextBoxTimerSpeed.SelectAll();
        TextBoxTimerSpeed.Focus(NavigationMethod.Unspecified);
    }
}

/*
 * Handles user actions in the main window. The Timer and Countdown-to fields can be nudged by an
 * increment, which pauses the running mode and can restart it. Title rows are read from an .xlsx
 * file on a background thread and then shown in the UI. Clicks on the mixer and titler address
 * borders copy or open URLs, depending on the modifier keys. The start handlers set _remainingTime
 * and start _countdownTimer. _startTimerRun, _data, _fullFilePath and _currentIndex are shared
 * with other parts of the class.
 */
using Avalonia;
using Avalonia.Controls;
using Avalonia.Controls.Primitives;
using Avalonia.Interactivity;
using Avalonia.Input;
using Avalonia.Layout;
using Avalonia.Media;
using Avalonia.Platform.Storage;
using Avalonia.Markup.Xaml;
using Avalonia.Threading;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Net.Sockets;
using System.Threading.Tasks;
using System.Threading;
using ZentaLix.Services; // For easy access to UpdateService.SetClipboardAsync


namespace ZentaLix.Views
{
    public partial class MainWindow : Window
    {
        /// <summary>
        /// Parses the Countdown-to field, moves it up or down by the increment through
        /// ApplyIncrement, and writes it back through FormatTime. When beepOnError is true, a parse
        /// failure beeps instead of showing a dialog, and the field is left unchanged.
        /// </summary>
        private async void AdjustCountdownToTime(TimeSpan increment, bool up, bool beepOnError)
        {
            // Read once, so the same mode decides both the pause before the edit and the restart
            // after it.
            bool isChecked = RadioButtonCountdownTo.IsChecked == true;
            if (isChecked) PauseTimer(); // pauze only if it runs
            if (TryParseTime(TextBoxCountdownTo.Text, out TimeSpan countdownTo))
            {
                TextBoxCountdownTo.Text = FormatTime(ApplyIncrement(countdownTo, increment, up));
            }
            else
            {
                if (!beepOnError)
                   await MessageDialog.ShowAsync(this, Loc.T("Incorrect time format in Countdown to."), "Message"); // Show error message
                else
                    Beep();
            }
            // Restarts only if this mode is selected and _startTimerRun is still set. It uses the
            // time-of-day start, StartTimerFromDailyTime, not StartTimer.
            if (isChecked && _startTimerRun) StartTimerFromDailyTime();
        }

        /// <summary>
        /// Follows the same pause, edit and restart flow as AdjustCountdownToTime, but for the
        /// Timer field.
        /// </summary>
        private async void AdjustTimerTime(TimeSpan increment, bool up, bool beepOnError)
        {
            bool isChecked = RadioButtonTimer.IsChecked == true;
            if (isChecked) PauseTimer(); // pauze only if it runs
            if (TryParseTime(TextBoxTimer.Text, out TimeSpan timer))
            {
                TextBoxTimer.Text = FormatTime(ApplyIncrement(timer, increment, up));
            }
            else
            {
                if (!beepOnError)
                    await MessageDialog.ShowAsync(this, Loc.T("Incorrect time format in Timer."), "Message"); // Show error message
                else
                    Beep();
            }
            // Restarts through StartTimer, under the same two conditions as the countdown variant.
            if (isChecked && _startTimerRun) StartTimer();
        }
        // ==========================
        // Excel => Titler methods

        // Pokus o načtení Excelu po kliknutí na Excel title
        // Button: Select and Load Excel file
        private async void BorderExcelTitle_PointerPressed(object? sender, PointerPressedEventArgs e)
        {
            var properties = e.GetCurrentPoint(BorderExcelTitle).Properties;
            // Only a left-button press acts; other buttons leave the event unhandled.
            if (!properties.IsLeftButtonPressed)
                return;

            e.Handled = true; // Potlačí další zpracování události, musíme zaručit, že nebude zachycena rodičovským prvkem

            // Shift+click reloads the remembered path without opening a picker. _currentIndex is
            // not reset here, so the displayed row position is kept after the reload.
            if (e.KeyModifiers.HasFlag(KeyModifiers.Shift))
            {
                await LoadExcelDataAsync(_fullFilePath);
                ShowTemporaryTooltip(BorderExcelTitle, Loc.T("✅ Excel file reloaded"), _excelTooltip, 1500);
            }
            else
            {
                // standard way to use window open dialog (not old ShowDialog)
                var files = await StorageProvider.OpenFilePickerAsync(new FilePickerOpenOptions
                {
                    Title = Loc.T("Select an Excel file"),
                    AllowMultiple = false,
                    FileTypeFilter = [
                        new FilePickerFileType(Loc.T("Excel files (*.xlsx)")) { Patterns = ["*.xlsx"] }
                    ]
                });

                // Cancelling the picker gives an empty list, and nothing changes.
                if (files.Count > 0)
                {
                    var fileName = files[0].TryGetLocalPath();
                    // TryGetLocalPath can yield null for storage items that have no local path;
                    // such a pick is ignored.
                    if (!String.IsNullOrEmpty(fileName))
                    {
                        _fullFilePath = fileName;
                        // A newly chosen file always starts at its first row.
                        _currentIndex = 0;
                        await LoadExcelDataAsync(_fullFilePath); // Load and  display data
                    }
                }
            }
        }

        // ==========================
        // Timer

        private async void BorderIP_PointerPressed(object? sender, PointerPressedEventArgs e)
        {
            var properties = e.GetCurrentPoint(this.BorderIP).Properties;
            if (!properties.IsLeftButtonPressed)
                return;

            // Clicks do nothing while _vMixStatus is false.
            if (!_vMixStatus)
                return;

            string url = $"http://{_vMixIPandPort}";
            if (e.KeyModifiers.HasFlag(KeyModifiers.Shift))
                url = url + "/api"; // hold Shift while clicking the IP link to copy the API URL
            await UpdateService.SetClipboardAsync(this, url);
            Debug.WriteLine("The URL has been copied to the clipboard");
            // Ctrl also opens the URL through the shell. A launch failure is swallowed, so the
            // clipboard copy still stands.
            if (e.KeyModifiers.HasFlag(KeyModifiers.Control))
            {
                try
                {
                    Process.Start(new ProcessStartInfo
                    {
                        FileName = url,
                        UseShellExecute = true
                    });
                }
                catch (Exception)
                {

                }
            }

        }

        // ==========================
        // Titler display

        private async void BorderTitlerIP_PointerPressed(object? sender, PointerPressedEventArgs e)
        {
            var properties = e.GetCurrentPoint(this.BorderTitlerIP).Properties;
            if (!properties.IsLeftButtonPressed)
                return;

            if (!_titlerStatus)
                return;

            string url = $"http://{_titlerIPandPort}";
            // Ctrl is checked first, so Ctrl+Shift gives /RemoteTemplates and opens it in the
            // browser. Shift alone gives /json, which is only copied.
            if (e.KeyModifiers.HasFlag(KeyModifiers.Control))
                url = url + "/RemoteTemplates"; // Show templates in a browser
            else if (e.KeyModifiers.HasFlag(KeyModifiers.Shift))
                url = url + "/json"; // Titler (post JSON) with another port

            await UpdateService.SetClipboardAsync(this, url);
            Debug.WriteLine("The URL has been copied to the clipboard");
            if (e.KeyModifiers.HasFlag(KeyModifiers.Control))
            {
                try
                {
                    Process.Start(new ProcessStartInfo
                    {
                        FileName = url,
                        UseShellExecute = true
                    });
                }
                catch (Exception)
                {

                }
            }
        }

        // ==========================
        // Spuštění odpočtu pro Countdown to

        private async void ButtonStartCountdown_Click(object? sender, RoutedEventArgs e)
        {
            if (TryParseTime(TextBoxCountdownTo.Text, out TimeSpan target))
            {
                // The target is read as a time of day and compared with the current local time of
                // day.
                var now = DateTime.Now.TimeOfDay;
                var diff = target - now;
                // For example, a target of 08:00:00 at 22:30:00 gives -14:30:00, and adding a day
                // gives 9:30:00. A target equal to now gives zero, not a full day.
                if (diff.TotalSeconds < 0)
                    diff = diff.Add(TimeSpan.FromDays(1)); // pokud je čas v minulosti, přidáme den

                // Fractional seconds are dropped, so 90.7 s becomes 90 s and the display counts in
                // whole seconds.
                _remainingTime = TimeSpan.FromSeconds(Math.Floor(diff.TotalSeconds));
                _countdownTimer.Start();
                ButtonStartTimer.IsEnabled = false;
                ButtonPauseTimer.IsEnabled = true;
                ButtonStopTimer.IsEnabled = true;
            }
            else
            {
                _startTimerRun = false;
                await MessageDialog.ShowAsync(this, Loc.T("The 'Countdown to' field contains an incorrect time format. Use: hh:mm:ss."), Loc.T("Incorrect format"));
            }
        }

        // ==========================
        // Row logic methods

        /// <summary>
        /// Applies the result of LoadExcelRows to the UI (_data + DisplayCurrentRow).
        /// Returns a Task so callers can await it without using async void.
        /// </summary>
        private async Task ApplyExcelResultAsync(
            List<Dictionary<string, string>> rows,
            string? error)
        {
            // _data takes the returned rows even when there is an error. The current row is
            // displayed only on success.
            _data = rows;
            if (error != null)
                await MessageDialog.ShowAsync(this, $"An error occurred while loading the Excel file.:\n{error}", "Error");
            else
                DisplayCurrentRow();
        }

    }
}

/*
 * Runs the operator-side logic of the main window: the on-screen message, the full-screen display
 * window, the spreadsheet row list and the four timing modes (timer, countdown to a clock time,
 * plain clock, stopwatch). Two dispatcher timers drive everything: ClockTimer_Tick refreshes the
 * wall clock and, while a run is active, pushes output; CountdownTimer_Tick moves _remainingTime
 * or _elapsedTime by one second per tick. Flags shared by these handlers (_startTimerRun,
 * _timerPauseStatus) decide whether Start resumes or reparses, and whether outputs are pushed. The
 * display window is optional; every path that writes to it first checks that it exists or is
 * visible.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.Http;
using System.Net.NetworkInformation;
using System.Text.Json;
using System.Threading;
using System.Threading.Tasks;
using Avalonia;
using Avalonia.Controls;
using Avalonia.Input;
using Avalonia.Interactivity;
using Avalonia.Layout;
using Avalonia.Media;
using Avalonia.Threading;
using ZentaLix.Services;

namespace ZentaLix.Views
{
    public partial class MainWindow : Window
    {
        private void ShowMessage()
        {
            // A null or whitespace-only box counts as empty, and showing an empty message hides
            // the current one instead.
            string message = (TextBoxMessage.Text ?? "").Trim();
            if (message.Length == 0) { HideMessage(); return; }
            _messageText = message;
            _messageVisible = true;
            UpdateMessageState();
        }

        private void HideMessage()
        {
            _messageVisible = false;
            UpdateMessageState();
        }

        /// <summary>
        /// Pass persist false to refresh the display window and buttons without writing the
        /// settings file, for example when restoring saved state.
        /// </summary>
        private void UpdateMessageState(bool persist = true)
        {
            if (persist)
            {
                _settings.MessageText = _messageText;
                _settings.MessageVisible = _messageVisible;
                _settings.Save();
            }

            // The display window only gets the message when it is open; Kijelzo_Click sends the
            // current message again right after opening it.
            _kijelzoForm?.SetMessage(_messageText, _messageVisible);

            ButtonMessageHide.IsEnabled = _messageVisible;
            if (_messageVisible)
            {
                // The check keeps the class from being added twice when Update is pressed
                // repeatedly.
                if (!ButtonMessageShow.Classes.Contains("GombAktiv")) ButtonMessageShow.Classes.Add("GombAktiv");
                ButtonMessageShow.Content = Loc.T("Update");
            }
            else
            {
                ButtonMessageShow.Classes.Remove("GombAktiv");
                ButtonMessageShow.Content = Loc.T("Show");
            }
        }

        private void TextBoxMessage_KeyDown(object sender, KeyEventArgs e)
        {
            // Marking the key handled stops Enter and Escape from also reaching other handlers.
            if (e.Key == Key.Enter) { ShowMessage(); e.Handled = true; }
            else if (e.Key == Key.Escape) { HideMessage(); e.Handled = true; }
        }

        /// <summary>A kozepre igazitas kikapcsolasa es elmentese.</summary>
        public void DisableAlignCentre()
        {
            // Nothing to change when both the live flag and the stored setting are already off, so
            // the settings file is not rewritten.
            if (!AlignCentre_aktiv && !_settings.AlignCentre) return;
            AlignCentre_aktiv = false;
            _settings.AlignCentre = false;
            _settings.Save();
            // The settings window, if open, has its toggle updated without raising its own change
            // handling.
            _settingsForm?.SetAlignCentreToggleSilently(false);
        }

        // ---- Kijelzo ----------------------------------------------------------
        private void SetDisplayText(string text)
        {
            TextboxDisplayTimer.Text = text;
            // The full-screen copy is updated only while the display window is active and visible;
            // the main window's box always gets the text.
            if (KijelzoFormAktivEsLathato()) _kijelzoForm!.SetTimerText(text);
        }

        private void ClockTimer_Tick(object? sender, EventArgs e)
        {
            // Updated on every tick whether or not a run is active, so the clock field stays live.
            TextBoxExactTime.Text = DateTime.Now.ToString("HH:mm:ss");
            // In clock mode nothing else drives the display, so this tick copies the clock into it
            // once Start has been pressed.
            if (RadioButtonTime.IsChecked == true && _startTimerRun)
                SetDisplayText(TextBoxExactTime.Text);

            // The sends are fire-and-forget; the discarded tasks are not awaited, so a slow
            // network call never delays the next tick.
            if (_startTimerRun && VMixEnableToggle_aktiv && SelectedTextBlock_adat != null)
                _ = KuldesVmixnekAsync();

            if (_startTimerRun && TitlerEnable_aktiv)
                _ = KuldesTitlernekAsync();

            if (_startTimerRun && H2REnableToggle_aktiv)
                _ = H2RFrissitAsync();
        }

        /// <summary>
        /// Returns width in device-independent pixels. The open display window's own width wins;
        /// otherwise the chosen screen's pixel width is divided by its scaling, e.g. 3840 px at
        /// scaling 2.0 gives 1920. With no screens it falls back to 1920.
        /// </summary>
        public double GetDisplayWidthDip()
        {
            if (_kijelzoForm != null && _kijelzoForm.Bounds.Width > 0)
                return _kijelzoForm.Bounds.Width;
            var screens = Screens.All.ToList();
            if (screens.Count == 0) return 1920;
            int idx = KepernyoValasztoCombo.SelectedIndex;
            // An out-of-range selection, including -1 for none, falls back to the first screen.
            if (idx < 0 || idx >= screens.Count) idx = 0;
            var s = screens[idx];
            return s.Bounds.Width / s.Scaling;
        }

        private void DisplayInitComboBox()
        {
            var screens = Screens.All.ToList();
            KepernyoValasztoCombo.Items.Clear();
            for (int i = 0; i < screens.Count; i++)
                KepernyoValasztoCombo.Items.Add(Loc.F("Display: {0}", i + 1));
            // With several screens the second one is preselected, so the display goes to a monitor
            // other than the first by default.
            if (KepernyoValasztoCombo.Items.Count == 1) KepernyoValasztoCombo.SelectedIndex = 0;
            else if (KepernyoValasztoCombo.Items.Count > 1) KepernyoValasztoCombo.SelectedIndex = 1;
        }

        /// <summary>
        /// Toggles the display window: opens it on the selected screen when none exists, otherwise
        /// closes it; cleanup for the close happens in KijelzoForm_Closed.
        /// </summary>
        private void Kijelzo_Click(object? sender, RoutedEventArgs e)
        {
            bool singleDisplay = KepernyoValasztoCombo.Items.Count == 1;

            if (_kijelzoForm == null)
            {
                var screens = Screens.All.ToList();
                int idx = KepernyoValasztoCombo.SelectedIndex;
                if (idx < 0 || idx >= screens.Count) idx = 0;
                // The index is clamped first, but an empty screen list still ends here before
                // screens[idx] is read.
                if (screens.Count == 0) return;

                var target = screens[idx];

                // Size is given in device-independent pixels (pixel bounds divided by scaling)
                // while Position stays in physical pixels.
                _kijelzoForm = new DisplayWindow
                {
                    Settings = _settings,
                    MainForm = this,
                    Topmost = !singleDisplay,
                    Position = new PixelPoint(target.Bounds.X, target.Bounds.Y),
                    Width = target.Bounds.Width / target.Scaling,
                    Height = target.Bounds.Height / target.Scaling,
                    WindowStartupLocation = WindowStartupLocation.Manual
                };
                // Subscribing before Show ensures a close by any route resets the reference and
                // the button.
                _kijelzoForm.Closed += KijelzoForm_Closed;
                _kijelzoForm.SetTimerText(TextboxDisplayTimer.Text ?? "00:00:00");
                _kijelzoForm.Show();
                // Position is set again after Show so the window lands on the target screen before
                // it goes full screen.
                _kijelzoForm.Position = new PixelPoint(target.Bounds.X, target.Bounds.Y);
                _kijelzoForm.WindowState = WindowState.FullScreen;

                // TopMost csak egy kepernyoset tesztelesnel: tobb TopMost
                // fullscreen-ablak felvaltva villogna.
                Topmost = singleDisplay;
                if (singleDisplay) Activate();

                KijelzoButton.Classes.Add("GombAktiv");
                KijelzoButton.Content = Loc.T("Display off");
                // After opening, the window gets the current settings and the current message so
                // it starts in the same state as the main window.
                FrissitKijelzoFormot();
                _kijelzoForm.SetMessage(_messageText, _messageVisible);
            }
            else
            {
                // Only Close is called here; the Closed handler clears _kijelzoForm and resets the
                // button.
                _kijelzoForm.Close();
            }
        }

        private void KijelzoForm_Closed(object? sender, EventArgs e)
        {
            // Unsubscribing and clearing the reference let the next click create a fresh window;
            // the blink timer stops because it has nothing left to flash.
            if (_kijelzoForm != null) _kijelzoForm.Closed -= KijelzoForm_Closed;
            _kijelzoForm = null;
            _blinkTimer.Stop();
            KijelzoButton.Classes.Remove("GombAktiv");
            KijelzoButton.Content = Loc.T("Display on");
        }

        private int _hatterFrissitesKor;

        /// <summary>
        /// A single loop refreshes the display background, then waits
        /// Hatterfrissites_gyakorisag_adat between refreshes. The flag blocks a second loop from
        /// starting and is also the stop signal; a loop that a later start has replaced ends too.
        /// </summary>
        public async Task StartBackgroundImageUpdaterAsync()
        {
            if (HatterkepFrissites_aktiv) return;
            HatterkepFrissites_aktiv = true;
            int kor = ++_hatterFrissitesKor;

            try
            {
                while (HatterkepFrissites_aktiv && kor == _hatterFrissitesKor)
                {
                    if (KijelzoFormAktivEsLathato() && HatterkepFrissites_aktiv)
                        _kijelzoForm!.UpdateBackgroundImage();

                    // A stop request set during this wait takes effect only when the delay ends
                    // and the loop condition is checked again.
                    await Task.Delay(Hatterfrissites_gyakorisag_adat);
                }
            }
            finally
            {
                // The flag is cleared even if a refresh throws, so a later call can start the loop
                // again; a replaced loop leaves it to the loop that replaced it.
                if (kor == _hatterFrissitesKor) HatterkepFrissites_aktiv = false;
            }
        }

        /// <summary>
        /// Only clears the flag; the running loop notices it after its current delay.
        /// </summary>
        public void StopBackgroundImageUpdater() => HatterkepFrissites_aktiv = false;

        /// <summary>
        /// Shows a numbered overlay in the top-left corner of every screen, numbered from 1 to
        /// match the display selector entries, and closes them all after two seconds.
        /// </summary>
        private void KepernyoEllenorzes_Click(object? sender, RoutedEventArgs e)
        {
            var screens = Screens.All.ToList();
            var wins = new List<Window>();
            for (int i = 0; i < screens.Count; i++)
            {
                var b = new Window
                {
                    WindowDecorations = WindowDecorations.None,
                    Topmost = true,
                    ShowInTaskbar = false,
                    CanResize = false,
                    Width = 189, Height = 205,
                    Background = new SolidColorBrush(Color.FromArgb(0xBF, 0x00, 0x00, 0x00)),
                    WindowStartupLocation = WindowStartupLocation.Manual,
                    Position = new PixelPoint(screens[i].Bounds.X, screens[i].Bounds.Y),
                    Content = new Border
                    {
                        Background = Brushes.Red,
                        HorizontalAlignment = HorizontalAlignment.Center,
                        VerticalAlignment = VerticalAlignment.Center,
                        Child = new TextBlock
                        {
                            Text = (i + 1).ToString(),
                            FontFamily = new FontFamily("Arial"),
                            FontSize = 160, FontWeight = FontWeight.Bold,
                            Foreground = Brushes.White,
                            Margin = new Thickness(6, 0)
                        }
                    }
                };
                b.Show();
                // Position is applied again after Show, as when opening the display window.
                b.Position = new PixelPoint(screens[i].Bounds.X, screens[i].Bounds.Y);
                wins.Add(b);
            }
            Avalonia.Threading.DispatcherTimer.RunOnce(() =>
            {
                // Errors while closing an overlay are ignored so the remaining overlays still get
                // closed.
                foreach (var w in wins) { try { w.Close(); } catch { } }
            }, TimeSpan.FromSeconds(2));
        }

        // =====================================================================
        // XLSX
        // =====================================================================
        private static (List<Dictionary<string, string>> rows, string? error) LoadExcelRows(string path)
        {
            // Exceptions become an error message in the tuple, so the caller gets an empty row
            // list plus the message instead of an exception.
            try { return (XlsxReader.ReadRows(path), null); }
            catch (Exception ex) { return (new(), ex.Message); }
        }

        private async Task LoadExcelDataAsync(string filePath)
        {
            // The file is read on a thread-pool thread; awaiting returns to the caller's context
            // before ApplyExcelResultAsync touches the controls.
            var (rows, error) = await Task.Run(() => LoadExcelRows(filePath));
            await ApplyExcelResultAsync(rows, error);
        }

        private void DisplayCurrentRow()
        {
            // An index outside the row list leaves all fields unchanged.
            if (_currentIndex < 0 || _currentIndex >= _data.Count) return;
            var row = _data[_currentIndex];
            if (row.TryGetValue("Title", out string? t)) LabelExcelTitle.Text = t;
            // The row's Timer column fills both the timer and the countdown-to field; a row
            // without the column leaves both as they were.
            if (row.TryGetValue("Timer", out string? start))
            {
                TextBoxTimer.Text = start;
                TextBoxCountdownTo.Text = start;
            }
        }

        /// <summary>Ideiglenes tooltip, amely ms ezredmasodperc utan visszaall az eredeti tartalomra.</summary>
        private static void ShowTemporaryTooltip(Control c, string text, object? original, int ms)
        {
            // Closing before setting the new tip makes an already open tooltip show the new text.
            ToolTip.SetIsOpen(c, false);
            ToolTip.SetTip(c, text);
            ToolTip.SetIsOpen(c, true);
            DispatcherTimer.RunOnce(() =>
            {
                ToolTip.SetIsOpen(c, false);
                // A string original is passed through Loc.Retranslate, so the restored tooltip
                // follows the current language even if it changed meanwhile.
                ToolTip.SetTip(c, original is string s ? Loc.Retranslate(s) : original);
            }, TimeSpan.FromMilliseconds(ms));
        }

        private void LabelExcelTitle_MouseWheel(object? sender, PointerWheelEventArgs e)
        {
            double delta = WheelDelta(e);
            // Wheel down (negative delta) moves to the next row and wheel up to the previous one;
            // a zero delta does nothing.
            if (delta < 0) XlsxNext_Click(XlsxNext, new RoutedEventArgs());
            else if (delta > 0) XlsxPrev_Click(XlsxPrev, new RoutedEventArgs());
            e.Handled = true;
        }

        // =====================================================================
        // Start (Timer / Countdown to / Time / Stopper)
        // =====================================================================
        private void ButtonStartTimer_Click(object? sender, RoutedEventArgs e)
        {
            // Set before the mode dispatch; CountdownTimer_Tick clears it when a countdown ends,
            // and clock mode relies on it in ClockTimer_Tick.
            _startTimerRun = true;
            if (RadioButtonTimer.IsChecked == true) StartTimer();
            else if (RadioButtonCountdownTo.IsChecked == true) StartTimerFromDailyTime();
            else if (RadioButtonTime.IsChecked == true)
            {
                ButtonStartTimer.IsEnabled = false;
                ButtonPauseTimer.IsEnabled = true;
                ButtonStopTimer.IsEnabled = true;
            }
            else if (RadioButtonStopper.IsChecked == true) StartStopper();
        }

        private async void StartTimer()
        {
            // The "Hiba!" text in the display is rejected the same way as an empty display.
            if (string.IsNullOrEmpty(TextboxDisplayTimer.Text) || TextboxDisplayTimer.Text == "Hiba!")
            {
                KozosFunkciok.MessageBox_hiba(this, Loc.T("Invalid time."));
                StopTimerVisual();
                return;
            }
            // After a pause _remainingTime is kept as it was; only a fresh start parses the
            // Timer field again.
            if (!_timerPauseStatus)
            {
                var (ok, dt, _) = InputParser.TryParseTime(TextBoxTimer.Text);
                if (!ok) { KozosFunkciok.MessageBox_hiba(this, Loc.T("Invalid time.")); StopTimerVisual(); return; }
                // The parsed time of day becomes a duration by subtracting today's midnight, e.g.
                // "00:05:00" gives five minutes.
                _remainingTime = dt - DateTime.Today;
            }
            _timerPauseStatus = false;
            SetTimerInterval();
            _countdownTimer.Start();
            ButtonStartTimer.IsEnabled = false;
            ButtonPauseTimer.IsEnabled = true;
            ButtonStopTimer.IsEnabled = true;
        }

        /// <summary>
        /// TimerSpeed_adat is a percentage: 100 gives a 1000 ms tick, 200 gives 500 ms. Each tick
        /// still counts one second, so the speed changes how fast displayed time runs. Zero or
        /// negative values become 1 percent, a 100000 ms tick.
        /// </summary>
        public void SetTimerInterval()
        {
            double speed = TimerSpeed_adat / 100.0;
            if (speed <= 0) speed = 0.01;
            _countdownTimer.Interval = TimeSpan.FromMilliseconds(1000.0 / speed);
        }

        private async void StartTimerFromDailyTime()
        {
            if (string.IsNullOrEmpty(TextBoxCountdownTo.Text) || TextBoxCountdownTo.Text == "Hiba!")
            {
                KozosFunkciok.MessageBox_hiba(this, Loc.T("Invalid time.")); StopTimerVisual(); return;
            }
            var (ok, dt, err) = InputParser.TryParseTime(TextBoxCountdownTo.Text);
            if (!ok) { KozosFunkciok.MessageBox_hiba(this, err!); StopTimerVisual(); return; }

            // The remaining time is measured from the current moment to the parsed clock time.
            TimeSpan remaining = dt - DateTime.Now;
            // A time already past today counts down to that time tomorrow.
            if (remaining.TotalSeconds < 0) remaining = remaining.Add(TimeSpan.FromDays(1));

            // The countdown starts only if CountdownToHasTimeLeftAsync returns true;
            // otherwise the controls are reset through StopTimerVisual.
            if (await CountdownToHasTimeLeftAsync(remaining))
            {
                _remainingTime = remaining;
                SetTimerInterval();
                _countdownTimer.Start();
                ButtonStartTimer.IsEnabled = false;
                ButtonPauseTimer.IsEnabled = true;
                ButtonStopTimer.IsEnabled = true;
            }
            else
            {
                StopTimerVisual();
            }
        }

        /// <summary>
        /// Only _remainingTime is cleared here; _elapsedTime is kept, so a paused stopwatch resumes
        /// where it stopped. Stop or a mode switch resets it.
        /// </summary>
        private void StartStopper()
        {
            _remainingTime = TimeSpan.Zero;
            SetTimerInterval();
            _countdownTimer.Start();
            ButtonStartTimer.IsEnabled = false;
            ButtonPauseTimer.IsEnabled = true;
            ButtonStopTimer.IsEnabled = true;
        }

        private void CountdownTimer_Tick(object? sender, EventArgs e)
        {
            if (RadioButtonStopper.IsChecked == true)
            {
                // The stopwatch counts up without limit; FormatTime shows only the hours
                // component, so past 24 hours the display wraps.
                _elapsedTime = _elapsedTime.Add(TimeSpan.FromSeconds(1));
                SetDisplayText(FormatTime(_elapsedTime));
            }
            else
            {
                // Reaching zero and stopping take two ticks: from 00:00:02 the ticks show
                // 00:00:01, then 00:00:00, and the third tick stops the timer.
                if (_remainingTime.TotalSeconds > 0)
                {
                    _remainingTime = _remainingTime.Subtract(TimeSpan.FromSeconds(1));
                    if (_remainingTime.TotalSeconds < 0) _remainingTime = TimeSpan.Zero;
                    SetDisplayText(FormatTime(_remainingTime));
                }
                else
                {
                    _countdownTimer.Stop();
                    ButtonStartTimer.IsEnabled = true;
                    ButtonPauseTimer.IsEnabled = false;
                    ButtonStopTimer.IsEnabled = false;
                    _startTimerRun = false;
                    _timerPauseStatus = false;
                    // Blinking starts only if the display window is shown; BlinkTimer_Tick stops
                    // itself once a new run begins.
                    if (KijelzoFormAktivEsLathato()) _blinkTimer.Start();
                }
            }

            // Outputs are pushed on every tick, including the final one that ends the countdown.
            if (VMixEnableToggle_aktiv) _ = KuldesVmixnekAsync();
            if (TitlerEnable_aktiv) _ = KuldesTitlernekAsync();
            if (H2REnableToggle_aktiv) _ = H2RFrissitAsync();
        }

        /// <summary>
        /// Sends the display text to the remote SetText HTTP API; it needs the connection flag, an
        /// input and a text block name, otherwise it returns without sending.
        /// </summary>
        private async Task KuldesVmixnekAsync()
        {
            if (!_vMixStatus) return;
            if (string.IsNullOrEmpty(VmixInput_adat) || string.IsNullOrEmpty(SelectedTextBlock_adat)) return;
            try
            {
                string display = TextboxDisplayTimer.Text ?? "";
                // With MmssToggle_aktiv the first three characters are dropped, e.g. "01:23:45" is
                // sent as "23:45".
                string sendText = MmssToggle_aktiv && display.Length > 3
                    ? display.Substring(3)  // HH:MM:SS -> MM:SS
                    : display;

                // Every value is URL-escaped, and ".Text" is appended to the text block name to
                // form the SelectedName parameter.
                string url = $"http://{_vMixIPandPort}/api/?Function=SetText" +
                             $"&Input={Uri.EscapeDataString(VmixInput_adat ?? "")}" +
                             $"&SelectedName={Uri.EscapeDataString(SelectedTextBlock_adat + ".Text")}" +
                             $"&Value={Uri.EscapeDataString(sendText)}";

                using var response = await HttpClients.VMix.GetAsync(url);
                if (!response.IsSuccessStatusCode)
                    throw new HttpRequestException($"HTTP {(int)response.StatusCode}: {response.ReasonPhrase}");
            }
            catch (TaskCanceledException) { }
            catch (Exception) { }
        }

        private void BlinkTimer_Tick(object? sender, EventArgs e)
        {
            // Flashing needs a visible display window, the flash option on and no active run; when
            // any condition fails the timer stops and the text is left visible.
            if (KijelzoFormAktivEsLathato() && TimerFlashes_aktiv && !_startTimerRun)
            {
                _kijelzoForm!.TimerVisible = !_kijelzoForm.TimerVisible;
            }
            else
            {
                _blinkTimer.Stop();
                if (_kijelzoForm != null) _kijelzoForm.TimerVisible = true;
            }
        }

        // =====================================================================
        // Kijelzo igazitas + gorgoskerek
        // =====================================================================
        private void TextboxDisplayTimer_MouseWheel(object? sender, PointerWheelEventArgs e)
        {
            e.Handled = true;
            TimeSpan increment = WheelIncrement(e.KeyModifiers);

            TimeSpan effective;
            if (RadioButtonStopper.IsChecked == true) effective = _elapsedTime;
            else if (RadioButtonTimer.IsChecked == true) effective = _remainingTime;
            else return;

            bool up = WheelDelta(e) > 0;
            // Stepping down never goes below zero, e.g. 00:00:30 minus one minute gives 00:00:00.
            effective = up ? effective.Add(increment)
                : effective > increment ? effective.Subtract(increment) : TimeSpan.Zero;

            SetDisplayText(FormatTime(effective));

            if (RadioButtonStopper.IsChecked == true) _elapsedTime = effective;
            else _remainingTime = effective;

            // While running, the countdown timer is stopped and started again so ticking continues
            // from the adjusted value.
            if (_startTimerRun)
            {
                PauseTimer();
                _countdownTimer.Start();
            }
        }

        private void TextBoxTimer_MouseWheel(object? sender, PointerWheelEventArgs e)
        {
            e.Handled = true;
            // Adjusts the timer field text instead of the live value; an unparsable field beeps
            // and stays as it is.
            AdjustTimerTime(WheelIncrement(e.KeyModifiers), WheelDelta(e) > 0, beepOnError: true);
        }

        private void TextBoxCountdownTo_MouseWheel(object? sender, PointerWheelEventArgs e)
        {
            e.Handled = true;
            AdjustCountdownToTime(WheelIncrement(e.KeyModifiers), WheelDelta(e) > 0, beepOnError: true);
        }

        private async void AdjustTimerField(TimeSpan increment, bool up, bool beepOnError = false)
        {
            var (ok, dt, _) = InputParser.TryParseTime(TextBoxTimer.Text);
            if (!ok) { if (beepOnError) Beep(); return; }
            TextBoxTimer.Text = FormatTime(ApplyIncrement(dt - DateTime.Today, increment, up));
        }

        private async void AdjustCountdownToField(TimeSpan increment, bool up, bool beepOnError = false)
        {
            var (ok, dt, _) = InputParser.TryParseTime(TextBoxCountdownTo.Text);
            if (!ok) { if (beepOnError) Beep(); return; }
            TextBoxCountdownTo.Text = FormatTime(ApplyIncrement(dt - DateTime.Today, increment, up));
        }

        /// <summary>
        /// Adds or subtracts one step, flooring at zero when the step is larger than the current
        /// value.
        /// </summary>
        private static TimeSpan ApplyIncrement(TimeSpan current, TimeSpan increment, bool up)
        {
            if (up) return current.Add(increment);
            return current >= increment ? current.Subtract(increment) : TimeSpan.Zero;
        }

        /// <summary>Ctrl = perc, Shift = ora, egyebkent masodperc.</summary>
        private static TimeSpan WheelIncrement(KeyModifiers mods)
        {
            // Control is tested first, so Ctrl+Shift steps by a minute.
            if (mods.HasFlag(KeyModifiers.Control)) return TimeSpan.FromMinutes(1);
            if (mods.HasFlag(KeyModifiers.Shift)) return TimeSpan.FromHours(1);
            return TimeSpan.FromSeconds(1);
        }

        /// <summary>
        /// Vertical scrolling is preferred; horizontal scrolling is used only when there is no
        /// vertical movement.
        /// </summary>
        private static double WheelDelta(PointerWheelEventArgs e) => e.Delta.Y != 0 ? e.Delta.Y : e.Delta.X;

        /// <summary>
        /// Parses with the invariant culture; null is treated as an empty string and fails.
        /// </summary>
        private static bool TryParseTime(string? s, out TimeSpan ts)
            => TimeSpan.TryParse(s ?? "", System.Globalization.CultureInfo.InvariantCulture, out ts);

        /// <summary>
        /// hh is the hours component (0–23), not total hours, so any whole days in the span are not
        /// shown.
        /// </summary>
        private static string FormatTime(TimeSpan ts) => ts.ToString(@"hh\:mm\:ss");

        private void XlsxPrev_Click(object? sender, RoutedEventArgs e)
        {
            // Navigation stops at the first and last rows and does not wrap.
            if (_currentIndex > 0)
            {
                _currentIndex--;
                DisplayCurrentRow();
            }
        }

        private void XlsxNext_Click(object? sender, RoutedEventArgs e)
        {
            if (_currentIndex < (_data?.Count ?? 0) - 1)
            {
                _currentIndex++;
                DisplayCurrentRow();
            }
        }

        private void ButtonStopTimer_Click(object? sender, RoutedEventArgs e)
        {
            PauseTimer();
            _startTimerRun = false;
            // Clearing the pause flag makes the next Start parse the time again instead of
            // resuming.
            _timerPauseStatus = false;
            ButtonStopTimer.IsEnabled = false;
            ButtonPauseTimer.IsEnabled = false;
            ButtonStartTimer.IsEnabled = true;

            // Timer mode restores the field's starting value and stopwatch mode resets to zero;
            // the other modes keep what is shown.
            if (RadioButtonTimer.IsChecked == true)
                SetDisplayText(TextBoxTimer.Text ?? "00:00:00");
            else if (RadioButtonStopper.IsChecked == true)
            {
                _elapsedTime = TimeSpan.Zero;
                SetDisplayText("00:00:00");
            }
        }

        private void ButtonPauseTimer_Click(object? sender, RoutedEventArgs e)
        {
            // The pause flag lets StartTimer resume from _remainingTime instead of reparsing the
            // Timer field.
            _timerPauseStatus = true;
            PauseTimer();
            _startTimerRun = false;
            ButtonStartTimer.IsEnabled = true;
            ButtonPauseTimer.IsEnabled = false;
        }

        private void PauseTimer() => _countdownTimer.Stop();

        private void RadioButtonTimer_CheckedChanged(object? sender, RoutedEventArgs e)
        {
            // Checked-changed fires for the button being unchecked too; only the newly checked one
            // acts.
            if (RadioButtonTimer.IsChecked != true) return;
            PauseTimer();
            // A mode switch during a run restarts in the new mode from the timer field's value;
            // otherwise the timer just stays stopped.
            if (_startTimerRun)
            {
                SetDisplayText(TextBoxTimer.Text ?? "00:00:00");
                StartTimer();
            }
        }

        private void RadioButtonStopper_CheckedChanged(object? sender, RoutedEventArgs e)
        {
            if (RadioButtonStopper.IsChecked != true) return;
            PauseTimer();
            if (_startTimerRun)
            {
                SetDisplayText("00:00:00");
                _elapsedTime = TimeSpan.Zero;
                StartStopper();
            }
        }

        private void RadioButtonCountdownTo_CheckedChanged(object? sender, RoutedEventArgs e)
        {
            if (RadioButtonCountdownTo.IsChecked != true) return;
            PauseTimer();
            if (_startTimerRun) StartTimerFromDailyTime();
        }

        private void RadioButtonTime_CheckedChanged(object? sender, RoutedEventArgs e)
        {
            if (RadioButtonTime.IsChecked != true) return;
            PauseTimer();
            // Clock mode needs no countdown timer, so only the buttons are set; ClockTimer_Tick
            // shows the clock.
            if (_startTimerRun)
            {
                ButtonStartTimer.IsEnabled = false;
                ButtonPauseTimer.IsEnabled = true;
            }
        }

        // =====================================================================
        // Segitseg
        // =====================================================================
        private async void ButtonHelp_Click(object? sender, RoutedEventArgs e)
        {
            // The language-specific manual is tried first; if its markdown cannot be read, the
            // default manual name is used.
            string manualFile = Loc.ManualFileName("ZentaLix_User_Manual");
            if (VideoUtilities.Manual.ManualService.ReadMarkdown(manualFile) == null)
                manualFile = "ZentaLix_User_Manual.md";  // fallback a meglevo kezikonyvre

            string? error = VideoUtilities.Manual.ManualService.Open(manualFile, Loc.T("VU Timer - User Manual"), this);
            if (error != null)
                await MessageDialog.ShowAsync(this, Loc.T("Cannot open the user manual.") + "\n" + error, Loc.T("Error"));
        }

        /// <summary>A kepernyovalaszto ("Kijelzo: n") szovege uj nyelven; a kivalasztott kepernyo megmarad.</summary>
        private void OnLanguageChanged()
        {
            int old = KepernyoValasztoCombo.SelectedIndex;
            // The entry count is taken from the old list rather than from the screens, so only the
            // labels change and the saved index stays valid.
            int count = KepernyoValasztoCombo.Items.Count;
            KepernyoValasztoCombo.Items.Clear();
            for (int i = 0; i < count; i++)
                KepernyoValasztoCombo.Items.Add(Loc.F("Display: {0}", i + 1));
            KepernyoValasztoCombo.SelectedIndex = old;
        }
    }
}

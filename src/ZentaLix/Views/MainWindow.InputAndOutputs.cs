/*
 * Handles the main window's input and its links to outside graphics systems. A space key press or
 * a right-click on an empty part of the window starts or pauses the timer. Separate paths send the
 * displayed timer text to H2R graphics over HTTP and to a titler through TitlerApi. A periodic
 * timer checks whether the titler can be reached and colours an indicator to match. Closing the
 * window stops every timer and closes the child windows.
 */
using System;
using System.Net.Http;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading.Tasks;
using Avalonia;
using Avalonia.Controls;
using Avalonia.Input;
using Avalonia.Interactivity;
using Avalonia.Media;
using Avalonia.Media.Imaging;
using Avalonia.Threading;
using Avalonia.VisualTree;
using ZentaLix.Services;

namespace ZentaLix.Views;

public partial class MainWindow : Window
{
    void ButtonSettings_Click(object? sender, RoutedEventArgs e)
    {
        // Only one settings window exists at a time. Its Closed handler clears the reference so
        // the next click builds a fresh one.
        if (_settingsForm == null)
        {
            _settingsForm = new SettingsWindow(_settings, this);
            _settingsForm.Closed += (_, _) =>
            {
                _settingsForm = null;
            };
        }

        // The settings window stays on top only when the screen list has exactly one entry.
        _settingsForm.Topmost = this.KepernyoValasztoCombo.Items.Count == 1;

        _settingsForm.Show();

        // Show alone does not undo minimising, so the window is restored first and then brought to
        // the front.
        if (_settingsForm.WindowState == WindowState.Minimized)
        {
            _settingsForm.WindowState = WindowState.Normal;
        }

        _settingsForm.Activate();
    }

    void Billentyulenyomas(object? sender, KeyEventArgs e)
    {
        // Only the space key is handled. Typing in any TextBox, including nested parts of one,
        // keeps its normal space.
        if (e.Key != Key.Space) return;

        var source = e.Source as Visual;
        if (source != null && IsInsideTextBox(source)) return;

        e.Handled = true;

        // Takes focus back to the window so that whichever control was focused does not also react
        // to the key.
        this.Focus();

        // When the timer is running, this pauses it here and sets the button states directly. When
        // it is not running, it goes through the Start handler.
        if (_startTimerRun)
        {
            _timerPauseStatus = true;
            PauseTimer();
            _startTimerRun = false;
            ButtonStartTimer.IsEnabled = true;
            ButtonPauseTimer.IsEnabled = false;
            return;
        }

        ButtonStartTimer_Click(ButtonStartTimer, null);
    }

    void BillentyuFelengedes(object? sender, KeyEventArgs e)
    {
        if (e.Key != Key.Space) return;

        var source = e.Source as Visual;
        if (source != null && IsInsideTextBox(source)) return;

        // The release is marked handled as well, so key-up handlers do not see a space whose press
        // was already used.
        e.Handled = true;
    }

    bool IsInsideTextBox(Visual? v)
    {
        // Walks up the visual tree until it reaches the window itself. A null source or a source
        // outside any TextBox gives false.
        while (v != null && v != this)
        {
            if (v is TextBox)
                return true;
            v = v.GetVisualParent();
        }
        return false;
    }

    void Form_MouseDown(object? sender, PointerPressedEventArgs e)
    {
        // A right-click on an empty area works like a Start/Pause toggle. Clicks that land on
        // buttons, combo boxes, radio buttons or text boxes are left to those controls.
        if (!e.GetCurrentPoint(this).Properties.IsRightButtonPressed) return;

        var v = e.Source as Visual;
        while (v != null && v != this)
        {
            if (v is Button || v is ComboBox || v is RadioButton || v is TextBox)
                return;
            v = v.GetVisualParent();
        }

        e.Handled = true;

        if (!_startTimerRun)
        {
            ButtonStartTimer_Click(ButtonStartTimer, null);
        }
        else
        {
            ButtonPauseTimer_Click(ButtonPauseTimer, null);
        }
    }

    async Task H2RFrissitAsync()
    {
        // The project ID and graphic ID are placed in the path of a request to a local endpoint.
        string url = $"http://localhost:4001/h2r-graphics/{H2RprojektID}/updateCue/{H2Rgrafika}";

        long nowMs = DateTimeOffset.UtcNow.ToUnixTimeMilliseconds();

        string rawTime = TextboxDisplayTimer.Text ?? "";
        // When the mm:ss option is set, the first three characters are dropped, so a text such as
        // 01:23:45 is sent as 23:45. Text of three characters or fewer is sent unchanged.
        string timeValue = H2RMmssToggle_aktiv && rawTime.Length > 3 ? rawTime.Substring(3) : rawTime;

        // The body has the form {"update":{"<content type>":"<time>"},"updatedAt":<unix ms>}. A
        // null content type becomes an empty key.
        var rootNode = new System.Text.Json.Nodes.JsonObject
        {
            ["update"] = new System.Text.Json.Nodes.JsonObject
            {
                [H2Rgrafika_tartalomtipus ?? ""] = timeValue
            },
            ["updatedAt"] = nowMs
        };
        string jsonBody = rootNode.ToJsonString();

        // Network and server errors are swallowed, so a failed update never interrupts the timer.
        try
        {
            using var content = new StringContent(jsonBody, Encoding.UTF8, "application/json");
            using var response = await HttpClients.H2R.PostAsync(url, content);
            if (!response.IsSuccessStatusCode) return;
        }
        catch (Exception)
        {
        }
    }

    public string TitlerIPandPort => _titlerIPandPort;

    /// <summary>
    /// These values control titler output. KuldesTitlernekAsync sends nothing unless the titler is
    /// reachable and both template and text block are non-empty.
    /// </summary>
    public bool TitlerEnable_aktiv { get; set; } = false;

    public bool TitlerMmss_aktiv { get; set; } = false;

    public string TitlerTemplate_adat { get; set; } = "";

    public string TitlerTextBlock_adat { get; set; } = "";

    public string TitlerKey_adat { get; set; } = "";

    public void SetTitlerAddress(string newAddress)
    {
        // The address is trimmed and saved before it is applied. The status then resets to
        // unreachable, with a red indicator, until a new check succeeds.
        _settings.TitlerAddress = newAddress.Trim();
        _settings.Save();
        ApplyTitlerAddress();

        _titlerStatus = false;
        SetTitlerIndicator(false);
        // An immediate check runs only while periodic checking is on. Otherwise the indicator
        // stays red.
        if (TitlerCheckTimer.IsEnabled)
        {
            _ = ReadTitlerStatusAsync();
        }
    }

    void ApplyTitlerAddress()
    {
        string clean = TitlerApi.CleanAddress(_settings.TitlerAddress);
        _titlerIPandPort = TitlerApi.NormalizeAddress(clean, _ipCimAuto);
        // The label shows the cleaned address. When that is empty, it shows _ipCimAuto, which
        // NormalizeAddress also receives.
        TitlerIPlabel.Text = string.IsNullOrEmpty(clean) ? _ipCimAuto : clean;
    }

    public void SetTitlerEnabled(bool enabled)
    {
        TitlerEnable_aktiv = enabled;
        RowTitlerStatus.IsVisible = enabled;

        // Enabling starts periodic checks and runs one at once. Disabling stops them and forces
        // the status to unreachable.
        if (enabled)
        {
            TitlerCheckTimer.Start();
            _ = ReadTitlerStatusAsync();
        }
        else
        {
            TitlerCheckTimer.Stop();
            _titlerStatus = false;
            SetTitlerIndicator(false);
        }
    }

    async Task ReadTitlerStatusAsync()
    {
        // The stored result gates every later send in KuldesTitlernekAsync.
        _titlerStatus = await TitlerApi.IsAvailableAsync(_titlerIPandPort);
        SetTitlerIndicator(_titlerStatus);
    }

    public void SetTitlerIndicator(bool status)
    {
        BorderTitlerStatus.Background = status ? Brushes.Green : Brushes.Red;
        // A reachable titler shows a plain green box. An unreachable one shows red with an "x".
        TitlerStatusText.Text = status ? "" : "x";
    }

    async Task KuldesTitlernekAsync()
    {
        if (!_titlerStatus
            || string.IsNullOrEmpty(TitlerTemplate_adat)
            || string.IsNullOrEmpty(TitlerTextBlock_adat))
            return;

        try
        {
            string rawTime = TextboxDisplayTimer.Text ?? "";
            // Uses the same mm:ss trimming as the H2R path, controlled by its own toggle.
            string timeValue = TitlerMmss_aktiv && rawTime.Length > 3 ? rawTime.Substring(3) : rawTime;
            await TitlerApi.SetTextAsync(
                _titlerIPandPort,
                TitlerKey_adat,
                TitlerTemplate_adat,
                TitlerTextBlock_adat,
                timeValue);
        }
        catch (TaskCanceledException)
        {
        }
        catch (Exception)
        {
        }
    }

    void MainWindow_Closing(object? sender, WindowClosingEventArgs e)
    {
        // Every timer and the background image updater stop before the child windows close, so no
        // tick can reach a window that is closing.
        _clockTimer.Stop();
        _countdownTimer.Stop();
        _blinkTimer.Stop();
        VMixCheckTimer.Stop();
        TitlerCheckTimer.Stop();
        StopBackgroundImageUpdater();
        _kijelzoForm?.Close();
        _kijelzoForm = null;
        _settingsForm?.Close();
        _settingsForm = null;
        // The vMix toggle is saved as off, so the next launch starts with it disabled.
        _settings.VMixEnableToggle = false;
        _settings.Save();
    }

    async void VMixCheckTimer_Tick(object? sender, EventArgs e)
    {
        await ReadvMixStatusAsync();
    }

    async void TitlerCheckTimer_Tick(object? sender, EventArgs e)
    {
        await ReadTitlerStatusAsync();
    }

    void KepernyoValasztoCombo_SelectionChanged(object? sender, SelectionChangedEventArgs e)
    {
        // If the settings window is open, its font size limit is recomputed for the newly chosen
        // screen.
        _settingsForm?.UpdateFontSizeMaximum();
    }

    void ButtonMessageShow_Click(object? sender, RoutedEventArgs e) => ShowMessage();

    void ButtonMessageHide_Click(object? sender, RoutedEventArgs e) => HideMessage();

    /// <summary>
    /// These six buttons change the timer value by one hour, minute or second; a bad field gives a
    /// message.
    /// </summary>
    void ButtonHHInc_Click(object? sender, RoutedEventArgs e) =>
        AdjustTimerTime(TimeSpan.FromHours(1), up: true, beepOnError: false);

    void ButtonHHDec_Click(object? sender, RoutedEventArgs e) =>
        AdjustTimerTime(TimeSpan.FromHours(1), up: false, beepOnError: false);

    void ButtonMMInc_Click(object? sender, RoutedEventArgs e) =>
        AdjustTimerTime(TimeSpan.FromMinutes(1), up: true, beepOnError: false);

    void ButtonMMDec_Click(object? sender, RoutedEventArgs e) =>
        AdjustTimerTime(TimeSpan.FromMinutes(1), up: false, beepOnError: false);

    void ButtonSSInc_Click(object? sender, RoutedEventArgs e) =>
        AdjustTimerTime(TimeSpan.FromSeconds(1), up: true, beepOnError: false);

    void ButtonSSDec_Click(object? sender, RoutedEventArgs e) =>
        AdjustTimerTime(TimeSpan.FromSeconds(1), up: false, beepOnError: false);

    /// <summary>
    /// The buttons ending in 2 change the countdown-to target time through AdjustCountdownToTime
    /// instead.
    /// </summary>
    void ButtonHHInc2_Click(object? sender, RoutedEventArgs e) =>
        AdjustCountdownToTime(TimeSpan.FromHours(1), up: true, beepOnError: false);

    void ButtonHHDec2_Click(object? sender, RoutedEventArgs e) =>
        AdjustCountdownToTime(TimeSpan.FromHours(1), up: false, beepOnError: false);

    void ButtonMMInc2_Click(object? sender, RoutedEventArgs e) =>
        AdjustCountdownToTime(TimeSpan.FromMinutes(1), up: true, beepOnError: false);

    void ButtonMMDec2_Click(object? sender, RoutedEventArgs e) =>
        AdjustCountdownToTime(TimeSpan.FromMinutes(1), up: false, beepOnError: false);

    void ButtonSSInc2_Click(object? sender, RoutedEventArgs e) =>
        AdjustCountdownToTime(TimeSpan.FromSeconds(1), up: true, beepOnError: false);

    void ButtonSSDec2_Click(object? sender, RoutedEventArgs e) =>
        AdjustCountdownToTime(TimeSpan.FromSeconds(1), up: false, beepOnError: false);
}

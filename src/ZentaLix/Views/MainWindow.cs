/*
 * Serves as the main control window: it reads saved settings into its properties and controls,
 * wires every button, wheel, key and timer event, and then runs start-up work when the window
 * opens. Opening shows any saved error, runs the run-count check, loads spreadsheet rows on a
 * background thread, detects the machine's IPv4 address and checks for updates. The vMix address
 * is derived from either a manual override or that detected IP and feeds a periodic HTTP status
 * check that colours an indicator green or red. A separate display window, when open, is refreshed
 * through a null-tolerant call, so callers need not know whether it exists.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Http;
using System.Net.NetworkInformation;
using System.Text.Json;
using System.Threading.Tasks;
using System.IO.Compression;
using Avalonia;
using Avalonia.Controls;
using Avalonia.Media;
using Avalonia.Input;
using Avalonia.Interactivity;
using Avalonia.Threading;
using ZentaLix.Services;

namespace ZentaLix.Views;

public partial class MainWindow : Window
{
    /// <summary>
    /// Spreadsheet rows, one dictionary per row; null until a load succeeds.
    /// </summary>
    private List<Dictionary<string, string>>? _data;
    private int _currentIndex;
    private string? _fullFilePath;
    private readonly string _positionFile = Path.Combine(AppContext.BaseDirectory, "i-lastdata.json");
    private readonly TimerSettingsManager _settings;
    private bool _startTimerRun;
    private bool _timerPauseStatus;
    private readonly DispatcherTimer _clockTimer = new DispatcherTimer { Interval = TimeSpan.FromMilliseconds(1000) };
    private readonly DispatcherTimer _countdownTimer = new DispatcherTimer();
    private readonly DispatcherTimer _blinkTimer = new DispatcherTimer { Interval = TimeSpan.FromMilliseconds(800) };
    /// <summary>
    /// Public so other windows can start or stop the periodic vMix check; its tick runs the HTTP
    /// status request.
    /// </summary>
    public readonly DispatcherTimer VMixCheckTimer = new DispatcherTimer { Interval = TimeSpan.FromMilliseconds(2000) };
    private DisplayWindow? _kijelzoForm;
    private SettingsWindow? _settingsForm;
    /// <summary>
    /// Loopback is the fallback until the background interface scan in the Opened handler finds a
    /// real IPv4 address, and it stays in use if the scan returns null.
    /// </summary>
    private string _ipCimAuto = "127.0.0.1";
    /// <summary>
    /// Always "host:port" once ApplyVmixAddress has run; empty before that.
    /// </summary>
    private string _vMixIPandPort = "";
    private bool _vMixStatus;
    private TimeSpan _elapsedTime;
    private TimeSpan _remainingTime;
    private object? _excelTooltip;
    private bool _vMixEnableToggle;
    private string? _messageText;
    private bool _messageVisible;
    public readonly DispatcherTimer TitlerCheckTimer = new DispatcherTimer { Interval = TimeSpan.FromMilliseconds(2000) };
    private string? _titlerIPandPort;
    private bool _titlerStatus;

    // A vMix HTTP-kérésekhez használt "IP:port" — a Beállításokból módosítható
    public string VMixIPandPort => _vMixIPandPort;

    // Automatikusan felismert gép-IP
    public string AutoIp => _ipCimAuto;

    // Kézi vMix cím beállítása (üres = vissza auto-IP-re). A kijelződekoráció frissül.
    public void SetVmixManualAddress(string v)
    {
        // Trimmed before saving, so a value of only spaces is stored as empty and means the
        // detected IP is used again.
        _settings.VmixManualAddress = v.Trim();
        _settings.Save();
        ApplyVmixAddress();
        // The old status belonged to the previous address, so it is cleared and the indicator
        // turned red until the new address answers.
        _vMixStatus = false;          // új címre újra ellenőrzés
        SetVmixIndicator(false);
        // An immediate check is fired without awaiting only when periodic checking is on;
        // otherwise the indicator stays red.
        if (VMixCheckTimer.IsEnabled) _ = ReadvMixStatusAsync();
    }

    // --- vMix kézi cím: explicit override, különben a felismert gép-IP ---
    private void ApplyVmixAddress()
    {
        var v = _settings.VmixManualAddress.Trim();
        // An empty manual value falls back to the detected machine IP.
        var baseHost = string.IsNullOrEmpty(v) ? _ipCimAuto : v;
        _vMixIPandPort = baseHost.Contains(':') ? baseHost : baseHost + ":8088";
        // The panel shows the host as entered or detected, without the port added above.
        IPlabel.Text = baseHost;      // jobb oldali IP-panel mindig az aktuális (kézi) érték
    }

    // A konstruktorban a beállításokból feltöltött property-k
    public bool MmssToggle_aktiv { get; set; }
    public bool H2RMmssToggle_aktiv { get; set; }
    public bool VMixEnableToggle_aktiv
    {
        get => _vMixEnableToggle;
        // The setter also shows or hides the vMix status row, so it must not run before
        // InitializeComponent has created that control.
        set { _vMixEnableToggle = value; RowVmixStatus.IsVisible = value; }
    }
    public bool AlignCentre_aktiv { get; set; }
    public bool TimerFlashes_aktiv { get; set; }
    public double TimerSpeed_adat { get; set; } = 100d;
    public string H2RprojektID { get; set; } = "";
    public string H2Rgrafika { get; set; } = "";
    public string H2Rgrafika_tartalomtipus { get; set; } = "";
    public bool H2REnableToggle_aktiv { get; set; }
    public string VmixInput_adat { get; set; } = "";
    public string SelectedTextBlock_adat { get; set; }
    public bool HatterkepFrissites_aktiv { get; set; }
    public int Hatterfrissites_gyakorisag_adat { get; set; } = 1000;

    public MainWindow()
    {
        InitializeLayout();

        // The default settings file must exist before the manager is built, because the manager
        // reads from that path.
        TimerSettingsManager.CheckAndCreateDefaultJson(_positionFile);
        _settings = new TimerSettingsManager(_positionFile);

        // --- Beállítások betöltése a controlokba ---
        MmssToggle_aktiv = _settings.MmssToggle;
        // Set through the property, so the vMix status row visibility matches the saved setting
        // from the start.
        VMixEnableToggle_aktiv = _settings.VMixEnableToggle;
        AlignCentre_aktiv = _settings.AlignCentre;
        TimerFlashes_aktiv = _settings.TimerFlashes;
        VmixInput_adat = _settings.VmixInputTitle;

        // --- Titler beállítások betöltése ---
        TitlerMmss_aktiv = _settings.TitlerMmss;
        TitlerTemplate_adat = _settings.TitlerTemplate;
        TitlerTextBlock_adat = _settings.TitlerTextBlock;
        TitlerKey_adat = _settings.TitlerKey;

        // --- Kijelző (mini-kijelző) üzenet betöltése ---
        _messageText = _settings.MessageText;
        // A saved "visible" flag is honoured only when there is non-blank text to show.
        _messageVisible = _settings.MessageVisible && !string.IsNullOrWhiteSpace(_messageText);
        TextBoxMessage.Text = _messageText;
        UpdateMessageState(false);

        SelectedTextBlock_adat = _settings.SelectedTextBlock;
        // The spreadsheet title's original tooltip is kept here before anything replaces it.
        _excelTooltip = ToolTip.GetTip(BorderExcelTitle);
        Loc.SetLanguage(_settings.Language);
        Loc.Attach(this);
        Loc.LanguageChanged += OnLanguageChanged;

        // Timer események
        _clockTimer.Tick += ClockTimer_Tick;
        _countdownTimer.Tick += CountdownTimer_Tick;
        _blinkTimer.Tick += BlinkTimer_Tick;
        // Async lambdas let each tick await the network check without blocking the UI thread.
        VMixCheckTimer.Tick += async (_, _) => await ReadvMixStatusAsync();
        TitlerCheckTimer.Tick += async (_, _) => await ReadTitlerStatusAsync();

        // Vezérlő események
        ButtonStartTimer.Click += ButtonStartTimer_Click;
        ButtonPauseTimer.Click += ButtonPauseTimer_Click;
        ButtonStopTimer.Click += ButtonStopTimer_Click;
        ButtonSettings.Click += ButtonSettings_Click;
        ButtonHelp.Click += ButtonHelp_Click;

        // The settings window may not be open, so the null-conditional call does nothing in that
        // case.
        KepernyoValasztoCombo.SelectionChanged += (_, _) => _settingsForm?.UpdateFontSizeMaximum();

        // Üzenet vezérlés: megjelenítő gomb, elrejtő gomb, billentyűkezelés
        ButtonMessageShow.Click += (_, _) => ShowMessage();
        ButtonMessageHide.Click += (_, _) => HideMessage();
        // Tunnel routing lets this handler see key presses before the TextBox handles them itself.
        TextBoxMessage.AddHandler(InputElement.KeyDownEvent,
            new EventHandler<KeyEventArgs>(TextBoxMessage_KeyDown), RoutingStrategies.Tunnel);

        KijelzoButton.Click += Kijelzo_Click;
        KepernyoEllenorzes.Click += KepernyoEllenorzes_Click;
        XlsxPrev.Click += XlsxPrev_Click;
        XlsxNext.Click += XlsxNext_Click;

        ButtonHHInc.Click += (_, _) => AdjustTimerTime(TimeSpan.FromHours(1), up: true, beepOnError: false);
        ButtonHHDec.Click += (_, _) => AdjustTimerTime(TimeSpan.FromHours(1), up: false, beepOnError: false);
        ButtonMMInc.Click += (_, _) => AdjustTimerTime(TimeSpan.FromMinutes(1), up: true, beepOnError: false);
        ButtonMMDec.Click += (_, _) => AdjustTimerTime(TimeSpan.FromMinutes(1), up: false, beepOnError: false);
        ButtonSSInc.Click += (_, _) => AdjustTimerTime(TimeSpan.FromSeconds(1), up: true, beepOnError: false);
        ButtonSSDec.Click += (_, _) => AdjustTimerTime(TimeSpan.FromSeconds(1), up: false, beepOnError: false);

        // This second button set changes the "countdown to" target time, not the timer duration.
        ButtonHHInc2.Click += (_, _) => AdjustCountdownToTime(TimeSpan.FromHours(1), up: true, beepOnError: false);
        ButtonHHDec2.Click += (_, _) => AdjustCountdownToTime(TimeSpan.FromHours(1), up: false, beepOnError: false);
        ButtonMMInc2.Click += (_, _) => AdjustCountdownToTime(TimeSpan.FromMinutes(1), up: true, beepOnError: false);
        ButtonMMDec2.Click += (_, _) => AdjustCountdownToTime(TimeSpan.FromMinutes(1), up: false, beepOnError: false);
        ButtonSSInc2.Click += (_, _) => AdjustCountdownToTime(TimeSpan.FromSeconds(1), up: true, beepOnError: false);
        ButtonSSDec2.Click += (_, _) => AdjustCountdownToTime(TimeSpan.FromSeconds(1), up: false, beepOnError: false);

        RadioButtonTimer.IsCheckedChanged += RadioButtonTimer_CheckedChanged;
        RadioButtonStopper.IsCheckedChanged += RadioButtonStopper_CheckedChanged;
        RadioButtonCountdownTo.IsCheckedChanged += RadioButtonCountdownTo_CheckedChanged;
        RadioButtonTime.IsCheckedChanged += RadioButtonTime_CheckedChanged;

        BorderDisplayTimer.AddHandler(InputElement.PointerWheelChangedEvent,
            new EventHandler<PointerWheelEventArgs>(TextboxDisplayTimer_MouseWheel), RoutingStrategies.Tunnel);
        BorderTimer.AddHandler(InputElement.PointerWheelChangedEvent,
            new EventHandler<PointerWheelEventArgs>(TextBoxTimer_MouseWheel), RoutingStrategies.Tunnel);
        BorderCountdownTo.AddHandler(InputElement.PointerWheelChangedEvent,
            new EventHandler<PointerWheelEventArgs>(TextBoxCountdownTo_MouseWheel), RoutingStrategies.Tunnel);
        BorderExcelTitle.AddHandler(InputElement.PointerWheelChangedEvent,
            new EventHandler<PointerWheelEventArgs>(LabelExcelTitle_MouseWheel), RoutingStrategies.Tunnel);

        BorderExcelTitle.PointerPressed += BorderExcelTitle_PointerPressed;
        BorderIP.PointerPressed += BorderIP_PointerPressed;
        BorderTitlerIP.PointerPressed += BorderTitlerIP_PointerPressed;

        // Globális billentyű- és egérgombkezelés (Tunnel fázis)
        AddHandler(InputElement.KeyDownEvent, new EventHandler<KeyEventArgs>(Billentyulenyomas), RoutingStrategies.Tunnel);
        AddHandler(InputElement.KeyUpEvent, new EventHandler<KeyEventArgs>(BillentyuFelengedes), RoutingStrategies.Tunnel);
        AddHandler(InputElement.PointerPressedEvent, new EventHandler<PointerPressedEventArgs>(Form_MouseDown), RoutingStrategies.Tunnel);

        // Applied now with the loopback default so the IP panel and vMix address are filled at
        // once; both are applied again after IP detection in the Opened handler.
        ApplyVmixAddress();
        ApplyTitlerAddress();
        SetTitlerEnabled(_settings.TitlerEnable);

        // Kezdő gomb-állapot: Start aktív, Pause és Stop letiltva
        ButtonStartTimer.IsEnabled = true;
        ButtonPauseTimer.IsEnabled = false;
        ButtonStopTimer.IsEnabled = false;
        // 24-hour format, e.g. 14:05:09.
        TextBoxExactTime.Text = DateTime.Now.ToString("HH:mm:ss");

        // Megjelenéskor szükséges inicializálás
        Opened += MainWindow_Opened;
        Closing += MainWindow_Closing;
    }

    private async void MainWindow_Opened(object? sender, System.EventArgs e)
    {
        DisplayInitComboBox();
        _clockTimer.Start();

        // Mentett hiba kiíratása, ha van
        if (_settings.LastError != null)
            await MessageDialog.ShowAsync(this, _settings.LastError, Loc.T("Error"));

        // Futásszám-ellenőrzés induláskor
        await UpdateService.CheckNumberOfRunsAsync(this, _settings);

        // File.Exists returns false for a null path, so nothing loads when no spreadsheet is
        // remembered.
        if (File.Exists(_fullFilePath))
        {
            // Copied to a local so the background task reads a fixed value even if the field
            // changes meanwhile.
            var path = _fullFilePath;
            // Nehéz rész háttérszálon — az UI nem blokkolódik
            var (rows, error) = await Task.Run(() => LoadExcelRows(path));
            // Awaiting Task.Run resumes on the UI thread, so the result is applied to controls
            // safely here.
            await ApplyExcelResultAsync(rows, error);
        }

        // IP-cím háttérszálon számolása (lokális hálózati IP-k felsorolása)
        string? autoIp = await Task.Run(AutomataIPcim);
        // A null result keeps the current automatic IP.
        if (autoIp != null)
        {
            _ipCimAuto = autoIp;
        }

        // vMix kézi cím (mentett felülírás) és Titler cím alkalmazása
        ApplyVmixAddress();
        ApplyTitlerAddress();
        // Runs one titler check at once instead of waiting for the first timer tick, and only when
        // that check timer is enabled.
        if (TitlerCheckTimer.IsEnabled) _ = ReadTitlerStatusAsync();

        // Runs last, after the addresses are settled.
        await UpdateService.CheckForUpdateAsync(this);
    }

    // Az első működő, nem virtuális (nem loopback, tunnel, PPP vagy VPN) hálózati interfész IPv4‑címét adja vissza.
    // Ha nincs találat, null-lal tér vissza.
    private static string? AutomataIPcim()
    {
        try
        {
            foreach (var netInterface in NetworkInterface.GetAllNetworkInterfaces())
            {
                // Interfaces that are down are skipped, so a disconnected adapter is never chosen.
                if (netInterface.OperationalStatus != OperationalStatus.Up)
                    continue;

                // Lower-casing lets the description filters match regardless of letter case.
                var desc = netInterface.Description.ToLowerInvariant();
                if (netInterface.NetworkInterfaceType == NetworkInterfaceType.Loopback
                    || netInterface.NetworkInterfaceType == NetworkInterfaceType.Tunnel
                    || netInterface.NetworkInterfaceType == NetworkInterfaceType.Ppp
                    || desc.Contains("virtual") || desc.Contains("vpn") || desc.Contains("hyper-v"))
                    continue;

                // The first IPv4 unicast address of the first qualifying interface wins; IPv6
                // addresses are passed over.
                foreach (var addr in netInterface.GetIPProperties().UnicastAddresses)
                {
                    if (addr.Address.AddressFamily == System.Net.Sockets.AddressFamily.InterNetwork)
                        return addr.Address.ToString();   // szokásos első IPv4 érték
                }
            }
        }
        catch (Exception)
        {
            // bármilyen hálózati kivétel (pl. nincs hálózat) esetén null-t adunk vissza
        }

        // Reached when no interface qualifies or the scan threw.
        return null;
    }

    // =========================================================================
    // vMix állapot-ellenőrzés
    // =========================================================================

    /// <summary>
    /// vMix API-hívás <see cref="VMixCheckTimer"/>-ből (HttpClient.GetAsync).
    /// </summary>
    private async Task ReadvMixStatusAsync()
    {
        try
        {
            var url = $"http://{_vMixIPandPort}/api";
            using var response = await HttpClients.VMix.GetAsync(url);
            // Any non-success HTTP status counts as unreachable, the same as a failed connection.
            if (response.IsSuccessStatusCode)
            {
                _vMixStatus = true;
                SetVmixIndicator(true);
            }
            else
            {
                _vMixStatus = false;
                SetVmixIndicator(false);
            }
        }
        catch (Exception)
        {
            // Timeouts, refused connections and malformed addresses all land here and turn the
            // indicator red.
            _vMixStatus = false;
            SetVmixIndicator(false);
        }
    }

    /// <summary>
    /// vMix kapcsolati jelző frissítése zöldre/pirosra.
    /// </summary>
    public void SetVmixIndicator(bool status)
    {
        TextBoxvMix.Background = status ? Brushes.Green : Brushes.Red;
        // The "x" marks a missing connection; when connected the text is empty and only the green
        // colour shows.
        TextBoxvMixText.Text = status ? "" : "x";
    }

    /// <summary>
    /// Kijelző-ablak létezik-e és látható-e jelenleg.
    /// </summary>
    private bool KijelzoFormAktivEsLathato()
    {
        // An existing but hidden display window counts as inactive.
        return _kijelzoForm != null && _kijelzoForm.IsVisible;
    }

    /// <summary>
    /// Kijelző-ablak timer-beállításainak frissítése; ha éppen nincs kijelző nyitva, no-op.
    /// </summary>
    public void FrissitKijelzoFormot()
    {
        // Does nothing when no display window has been created.
        _kijelzoForm?.FrissitTimerBeallitasokat();
    }
}

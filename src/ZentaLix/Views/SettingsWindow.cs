/*
 * Copies the current settings from the settings manager and main window into the window's
 * controls, then wires each control so that edits are saved or pushed back to the main window
 * straight away. A _loading flag stops the guarded handlers from saving while controls are being
 * filled by code. It starts true, is cleared when the window opens, and is set again only while
 * the H2R project list is filled. On open, vMix inputs, titler templates and H2R projects are
 * fetched one after another. The window height is capped to its screen's working area and resized
 * to fit its content.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Avalonia;
using Avalonia.Controls;
using Avalonia.Interactivity;
using Avalonia.Media;
using Avalonia.Platform.Storage;
using ZentaLix.Services;

namespace ZentaLix.Views
{
    public partial class SettingsWindow : Window
    {
        private readonly TimerSettingsManager _settings;
        private readonly MainWindow _mainForm;
        private object? _vmixStatusArg;
        private object? _titlerStatusArg;
        /// <summary>
        /// Stays true from construction until Opened, so values written by the Init calls do not
        /// trigger the handlers that check it.
        /// </summary>
        private bool _loading = true;
        private Color _selectedColor = Colors.White;
        private List<VmixTitleInput> _vmixInputs = new();
        private string _vmixStatusFormat = "";
        private string _titlerStatusFormat = "";

        private readonly Dictionary<string, System.Text.Json.JsonElement> _projectDict = new();
        private readonly Dictionary<string, System.Text.Json.JsonElement> _cueDict = new();

        /// <summary>
        /// The window's screen can change with size, scaling or position, so the height cap is
        /// recomputed on each of these events and on open.
        /// </summary>
        public SettingsWindow() { InitializeComponent(); RootPanel.SizeChanged += (_, _) => FitToContent(); ScalingChanged += (_, _) => FitToContent(); PositionChanged += (_, _) => FitToContent(); Opened += (_, _) => FitToContent(); }

        private void FitToContent()
        {
            var screen = Screens.ScreenFromWindow(this) ?? Screens.Primary;   // a képernyő munkaterülete („Available Bounds")
            if (screen != null)
            {
                // Converts physical pixels to device-independent units. For example, a
                // 2160-pixel-high working area at scaling 1.5 gives 1440, minus 40 leaves 1400.
                double limit = screen.WorkingArea.Height / screen.Scaling - 40;  // ablak maximális magassága
                // The 0.5 tolerance stops MaxHeight from being written again on every call when
                // the value has not really changed.
                if (Math.Abs(MaxHeight - limit) > 0.5) MaxHeight = limit;
            }
            if (SizeToContent != SizeToContent.Height) SizeToContent = SizeToContent.Height;
        }

        public SettingsWindow(TimerSettingsManager settings, MainWindow mainForm) : this()
        {
            // These fields are assigned only here. The parameterless constructor leaves them null,
            // which is why the H2R toggle handlers check _mainForm.
            _settings = settings;
            _mainForm = mainForm;

            // Handlers are attached before the Init calls, so the values those calls set raise
            // them. Only _loading, still true here, keeps the guarded ones from saving.
            WireEvents();

            // Timer
            InitTimerSettings();
            InitMessageSettings();
            TextBoxBackgroundRefresh.Text = mainForm.Hatterfrissites_gyakorisag_adat.ToString(System.Globalization.CultureInfo.InvariantCulture);
            // Invariant culture keeps '.' as the decimal separator. The "0.0" format shows one
            // decimal place, so 1 becomes "1.0".
            TextBoxTimerSpeed.Text = mainForm.TimerSpeed_adat.ToString("0.0", System.Globalization.CultureInfo.InvariantCulture);
            ToggleBackgroundRefresh.IsChecked = mainForm.HatterkepFrissites_aktiv;

            // vMix / Titler
            InitvMixSettings();
            InitTitlerSettings();

            // Language selector
            InitLanguageSelector();

            // Localize this window + react to runtime language changes
            Loc.Attach(this);
            // LanguageChanged is reached through the type, and the handler is removed on Closed so
            // a closed window is no longer called.
            Loc.LanguageChanged += OnLanguageChanged;
            Closed += (_, _) => Loc.LanguageChanged -= OnLanguageChanged;

            Opened += SettingsWindow_Opened;
        }

        private void WireEvents()
        {
            // Timer handlers
            CmbFontFamily.SelectionChanged += (_, _) => { if (_loading) return; UpdateFontSizeMaximum(); SaveSettings(); };
            NumFontSize.ValueChanged += (_, _) => { if (!_loading) SaveSettings(); };
            // Tunnel routing lets this handler see the wheel event before the numeric control
            // handles it itself.
            NumFontSize.AddHandler(PointerWheelChangedEvent, NumFontSize_PointerWheel, RoutingStrategies.Tunnel);

            CmbMessageFontFamily.SelectionChanged += (_, _) => SaveMessageSettings();
            NumMessageFontSize.ValueChanged += (_, _) => SaveMessageSettings();
            NumMessageFontSize.AddHandler(PointerWheelChangedEvent, NumMessageFontSize_PointerWheel, RoutingStrategies.Tunnel);
            CmbMessageFlash.SelectionChanged += (_, _) => SaveMessageSettings();

            BtnMessageColor.Click += BtnMessageColor_Click;
            BtnMessageBackColor.Click += BtnMessageBackColor_Click;
            BtnColorPicker.Click += BtnColorPicker_Click;
            BtnPictureBoxColor.Click += BtnPictureBoxColor_Click;
            BtnSelectImage.Click += BtnSelectImage_Click;
            BtnClearImage.Click += BtnClearImage_Click;

            TextBoxBackgroundRefresh.AddHandler(PointerWheelChangedEvent, TextBoxBackgroundRefresh_MouseWheel, RoutingStrategies.Tunnel);
            // Typed characters are filtered in the tunnel phase, before the text box inserts them.
            TextBoxBackgroundRefresh.AddHandler(TextInputEvent, DigitsOnly_TextInput, RoutingStrategies.Tunnel);
            TextBoxBackgroundRefresh.AddHandler(KeyDownEvent, TextBoxBackgroundRefresh_KeyDown, RoutingStrategies.Tunnel);

            TextBoxTimerSpeed.AddHandler(PointerWheelChangedEvent, TextBoxTimerSpeed_MouseWheel, RoutingStrategies.Tunnel);
            TextBoxTimerSpeed.AddHandler(TextInputEvent, DecimalOnly_TextInput, RoutingStrategies.Tunnel);
            TextBoxTimerSpeed.AddHandler(KeyDownEvent, TimerSpeed_KeyDown, RoutingStrategies.Tunnel);

            ToggleBackgroundRefresh.CheckedChanged += ToggleBackgroundRefresh_CheckedChanged;
            ToggleTimerCentre.CheckedChanged += ToggleTimerCentre_CheckedChanged;
            ToggleFlashesTimer.CheckedChanged += ToggleFlashesTimer_CheckedChanged;

            // Toggle handlers
            ToggleVmixEnable.CheckedChanged += ToggleVmixEnable_CheckedChanged;
            ToggleVmixMmss.CheckedChanged += ToggleVmixMmss_CheckedChanged;
            ToggleH2REnable.CheckedChanged += (_, _) => { if (_mainForm != null) _mainForm.H2REnableToggle_aktiv = ToggleH2REnable.IsChecked; };
            ToggleH2RMmss.CheckedChanged += (_, _) => { if (_mainForm != null) _mainForm.H2RMmssToggle_aktiv = ToggleH2RMmss.IsChecked; };

            // Collapsible panels
            BindCollapsible(HeaderTitler, ArrowTitler, PanelTitler);
            BindCollapsible(HeaderVmix, ArrowVmix, PanelVmix);
            BindCollapsible(HeaderH2R, ArrowH2R, PanelH2R);

            // Label-to-toggle
            BindLabelToToggle(LabelCentre, ToggleTimerCentre);
            BindLabelToToggle(LabelFlashes, ToggleFlashesTimer);
            BindLabelToToggle(LabelVmix, ToggleVmixEnable);
            BindLabelToToggle(LabelMmss, ToggleVmixMmss);
            BindLabelToToggle(LabelH2R, ToggleH2REnable);
            BindLabelToToggle(LabelH2RMmss, ToggleH2RMmss);

            // Address fields
            TextBoxVmixIp.AddHandler(KeyDownEvent, async (_, e) => { if (e.Key == Avalonia.Input.Key.Enter) { e.Handled = true; await ApplyVmixAddressAsync(TextBoxVmixIp.Text); } }, RoutingStrategies.Tunnel);
            TextBoxVmixIp.LostFocus += async (_, _) => await ApplyVmixAddressAsync(TextBoxVmixIp.Text);
            // An empty address is passed on purpose when the auto button is clicked, and the text
            // box is cleared to match.
            ButtonVmixIpAuto.Click += async (_, _) => { TextBoxVmixIp.Text = ""; await ApplyVmixAddressAsync(""); };

            // VU Titler: toggles, address, key and the template and text block dropdowns
            ToggleTitlerEnable.CheckedChanged += ToggleTitlerEnable_CheckedChanged;
            ToggleTitlerMmss.CheckedChanged += ToggleTitlerMmss_CheckedChanged;
            BindLabelToToggle(LabelTitler, ToggleTitlerEnable);
            BindLabelToToggle(LabelTitlerMmss, ToggleTitlerMmss);
            TextBoxTitlerAddress.AddHandler(KeyDownEvent, async (_, e) => { if (e.Key == Avalonia.Input.Key.Enter) { e.Handled = true; await ApplyTitlerAddressAsync(TextBoxTitlerAddress.Text ?? ""); } }, RoutingStrategies.Tunnel);
            TextBoxTitlerAddress.LostFocus += async (_, _) => await ApplyTitlerAddressAsync(TextBoxTitlerAddress.Text ?? "");
            ButtonTitlerIpAuto.Click += async (_, _) => { TextBoxTitlerAddress.Text = ""; await ApplyTitlerAddressAsync(""); };
            TextBoxTitlerKey.AddHandler(KeyDownEvent, (_, e) => { if (e.Key == Avalonia.Input.Key.Enter) { e.Handled = true; ApplyTitlerKey(); } }, RoutingStrategies.Tunnel);
            TextBoxTitlerKey.LostFocus += (_, _) => ApplyTitlerKey();
            TitlerTemplateComboBox.SelectionChanged += TitlerTemplateComboBox_SelectionChanged;
            TitlerTextBlockComboBox.SelectionChanged += TitlerTextBlockComboBox_SelectionChanged;
            ButtonTitlerRefresh.Click += async (_, _) => await LoadTitlerTemplatesAsync();

            // Input dropdown
            VmixInputComboBox.SelectionChanged += VmixInputComboBox_SelectionChanged;
            ButtonVmixRefresh.Click += async (_, _) => await LoadVmixInputsAsync();

            // vMix text block dropdown
            TextBlockComboBox.SelectionChanged += TextBlockComboBox_SelectionChanged;

            // H2R dropdowns
            ComboBoxH2Rprojects.SelectionChanged += ComboBoxH2Rprojects_SelectionChanged;
            CuesCombobox.SelectionChanged += CuesCombobox_SelectionChanged;

            // H2R Show/Hide
            ButtonH2RShow.Click += async (_, _) => await ApplyH2rCueAction("show");
            ButtonH2RHide.Click += async (_, _) => await ApplyH2rCueAction("hide");
            ButtonH2RRefresh.Click += async (_, _) => await ReloadH2RProjectsAsync();
        }

        // “▶ / ▼ Label” headers expand/collapse their panel.
        private static void BindCollapsible(Border header, TextBlock arrow, Control panel)
        {
            // The starting arrow reflects the panel's visibility as set at load time.
            arrow.Text = panel.IsVisible ? "▼" : "▶";
            header.PointerPressed += (_, e) =>
            {
                // Only a left-button press toggles the panel, and other buttons pass through
                // unhandled.
                if (!IsLeft(e, header)) return;
                panel.IsVisible = !panel.IsVisible;
                arrow.Text = panel.IsVisible ? "▼" : "▶";
                e.Handled = true;
            };
        }

        private static bool IsLeft(Avalonia.Input.PointerPressedEventArgs e, Visual v)
            => e.GetCurrentPoint(v).Properties.IsLeftButtonPressed;

        private static void BindLabelToToggle(TextBlock label, Controls.CustomToggle toggle)
        {
            label.PointerPressed += (_, e) =>
            {
                if (!IsLeft(e, label)) return;
                // Flipping IsChecked raises the toggle's CheckedChanged, so clicking the label
                // runs the same handler as clicking the toggle.
                toggle.IsChecked = !toggle.IsChecked;
                e.Handled = true;
            };
        }

        private void InitTimerSettings()
        {
            foreach (string name in FontNames())
                CmbFontFamily.Items.Add(name);
            // A saved family that is not installed leaves the list without a selection, and
            // SaveSettings then keeps the stored name.
            CmbFontFamily.SelectedItem = _settings.FontFamily;
            // The maximum comes first, so the size is shown within the limit of the display.
            UpdateFontSizeMaximum();
            NumFontSize.Value = _settings.FontSize;
            _selectedColor = _settings.FontColor;
            BtnColorPicker.Background = new SolidColorBrush(_selectedColor);
            BtnPictureBoxColor.Background = new SolidColorBrush(_settings.PictureBoxBackColor);
            BtnSelectImage.Content = string.IsNullOrEmpty(_settings.SelectedImage) ? Loc.T("Select image") : System.IO.Path.GetFileName(_settings.SelectedImage);
            ToggleTimerCentre.IsChecked = _settings.AlignCentre;
            ToggleFlashesTimer.IsChecked = _settings.TimerFlashes;
        }

        private void InitMessageSettings()
        {
            foreach (string name in FontNames())
                CmbMessageFontFamily.Items.Add(name);
            CmbMessageFontFamily.SelectedItem = _settings.MessageFontFamily;
            NumMessageFontSize.Value = _settings.MessageFontSize;
            BtnMessageColor.Background = new SolidColorBrush(_settings.MessageFontColor);
            BtnMessageBackColor.Background = new SolidColorBrush(_settings.MessageBackColor);
            // Only 0, 1 and 2 match the items (Off, 3 times, Continuous); any other value shows Off.
            int flash = _settings.MessageFlashMode;
            CmbMessageFlash.SelectedIndex = flash is < 0 or > 2 ? 0 : flash;
        }

        private static List<string> FontNames() =>
            FontManager.Current.SystemFonts.Select(f => f.Name).Distinct().OrderBy(n => n).ToList();

        /// <summary>
        /// An empty address box shows the detected IP as its placeholder, so "Auto" visibly goes
        /// back to it.
        /// </summary>
        private void InitvMixSettings()
        {
            TextBoxVmixIp.Text = _settings.VmixManualAddress;
            TextBoxVmixIp.PlaceholderText = Loc.F("{0} (auto)", _mainForm.AutoIp);
            ToggleVmixEnable.IsChecked = _mainForm.VMixEnableToggle_aktiv;
            ToggleVmixMmss.IsChecked = _mainForm.MmssToggle_aktiv;
        }

        private void InitTitlerSettings()
        {
            TextBoxTitlerAddress.Text = _settings.TitlerAddress;
            TextBoxTitlerAddress.PlaceholderText = Loc.F("{0} (auto)", _mainForm.AutoIp);
            TextBoxTitlerKey.Text = _settings.TitlerKey;
            ToggleTitlerEnable.IsChecked = _mainForm.TitlerEnable_aktiv;
            ToggleTitlerMmss.IsChecked = _mainForm.TitlerMmss_aktiv;
        }

        private void InitLanguageSelector()
        {
            foreach (var language in Loc.Languages)
                CmbLanguage.Items.Add(language.Name);
            CmbLanguage.SelectedIndex = Loc.Languages.ToList().FindIndex(l => l.Code == Loc.Language);
            // Wired after the current language is selected, so opening the window changes nothing.
            // SetLanguage retranslates every window attached to Loc at once.
            CmbLanguage.SelectionChanged += (_, _) =>
            {
                if (CmbLanguage.SelectedIndex < 0)
                    return;
                string code = Loc.Languages[CmbLanguage.SelectedIndex].Code;
                _settings.Language = code;
                _settings.Save();
                Loc.SetLanguage(code);
            };
        }

        /// <summary>
        /// Runs after Loc has retranslated the window's fixed texts; the texts built with a value
        /// (status lines, placeholders, the font size tooltip) are built again here.
        /// </summary>
        private void OnLanguageChanged()
        {
            ShowVmixStatus(_vmixStatusFormat, _vmixStatusArg);
            ShowTitlerStatus(_titlerStatusFormat, _titlerStatusArg);
            TextBoxVmixIp.PlaceholderText = Loc.F("{0} (auto)", _mainForm.AutoIp);
            TextBoxTitlerAddress.PlaceholderText = Loc.F("{0} (auto)", _mainForm.AutoIp);
            UpdateFontSizeMaximum();
        }

        private async void SettingsWindow_Opened(object? sender, EventArgs e)
        {
            // _loading is cleared before the vMix and titler loads, so any guarded handlers they
            // raise run normally.
            _loading = false;
            await LoadVmixInputsAsync();
            await LoadTitlerTemplatesAsync();
            var json = await FetchH2RProjectsAsync();
            // Only filling the H2R projects and H2Ratvetel run with _loading set. The flag is then
            // cleared again for user edits.
            _loading = true;
            FillH2RProjects(json);
            H2Ratvetel();
            _loading = false;
        }
    }
}

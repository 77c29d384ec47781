/*
 * Code-behind for the settings window that turns control events into stored settings and refreshes
 * the timer display, and that links the timer text to a graphics cue served on localhost port
 * 4001. Font, colour and image handlers write to _settings, call Save and then
 * _mainForm.FrissitKijelzoFormot, so each change shows at once. The cue panel works as a cascade:
 * a JSON project list fills the project box, the project's cues fill the cue box, and the cue's
 * text-like fields fill the element box. Every selection is written back to _mainForm, except
 * while _loading is set, so stored choices survive the refill.
 */
using System;
using System.Linq;
using System.Net.Http;
using System.Text.Json;
using Avalonia.Controls;
using Avalonia.Input;
using Avalonia.Interactivity;
using Avalonia.Platform.Storage;
using System.Threading.Tasks;
using ZentaLix.Controls;
using ZentaLix.Services;

namespace ZentaLix.Views;

public partial class SettingsWindow : Window
{
    /// <summary>
    /// Matching is exact and case-sensitive: only cues whose "type" string equals one of these two
    /// values reach the cue box.
    /// </summary>
    private static readonly System.Collections.Generic.List<string> CueTypesFilter = new System.Collections.Generic.List<string> { "utility_large_text", "message" };

    /// <summary>
    /// Scrolling steps the refresh interval by 50, or by 1000 with Ctrl held. Text that does not
    /// parse counts as 1000, so one wheel notch up gives 1050.
    /// </summary>
    private void TextBoxBackgroundRefresh_MouseWheel(object? sender, PointerWheelEventArgs e)
    {
        if (!int.TryParse(TextBoxBackgroundRefresh.Text, out int currentValue))
            currentValue = 1000;

        int step = e.KeyModifiers.HasFlag(KeyModifiers.Control) ? 1000 : 50;
        // Vertical delta wins, and horizontal delta is used only when vertical is zero; a zero
        // total leaves the value unchanged but still runs it through the clamp.
        double direction = e.Delta.Y != 0 ? e.Delta.Y : e.Delta.X;

        if (direction > 0)
            currentValue += step;
        else if (direction < 0)
            currentValue -= step;

        ApplyBackgroundRefresh(currentValue);
        e.Handled = true;
    }

    private async void TextBoxBackgroundRefresh_KeyDown(object? sender, KeyEventArgs e)
    {
        // Enter with text that does not parse returns without marking the event handled, so the
        // key passes on.
        if (e.Key != Key.Enter || !int.TryParse(TextBoxBackgroundRefresh.Text, out int value))
            return;

        e.Handled = true;
        ApplyBackgroundRefresh(value);
        // Runs only after the clamped value has been written back to the box and to _mainForm.
        await ReloadH2RProjectsAsync();
    }

    private void ApplyBackgroundRefresh(int value)
    {
        // Keeps the interval within 500..9000, e.g. 9500 becomes 9000 and 120 becomes 500. The
        // clamped value, not the typed one, is what the main form receives.
        int clamped = System.Math.Max(500, System.Math.Min(9000, value));
        TextBoxBackgroundRefresh.Text = clamped.ToString(System.Globalization.CultureInfo.InvariantCulture);
        // Rewriting Text moves the caret, so it is placed back at the end for further typing.
        TextBoxBackgroundRefresh.CaretIndex = TextBoxBackgroundRefresh.Text.Length;

        if (_mainForm != null)
            _mainForm.Hatterfrissites_gyakorisag_adat = clamped;
    }

    /// <summary>
    /// Only the existing text is checked for a separator, so the first '.' or ',' is allowed and
    /// any later one is blocked. One bad character rejects the whole input chunk.
    /// </summary>
    private void DecimalOnly_TextInput(object? sender, TextInputEventArgs e)
    {
        // Allow only digits and a single decimal separator ('.' or ',').
        if (string.IsNullOrEmpty(e.Text) || sender is not TextBox tb)
            return;

        foreach (char c in e.Text)
        {
            if (char.IsDigit(c)) continue;
            if ((c == '.' || c == ',') && !((tb.Text ?? "").Contains('.') || (tb.Text ?? "").Contains(','))) continue;
            e.Handled = true;
            return;
        }
    }

    /// <summary>Parse with either '.' or ',' as the decimal separator.</summary>
    private static bool TryParseDouble(string s, out double value) =>
        double.TryParse((s ?? "").Replace(',', '.'), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out value);

    /// <summary>Célpont szélességének kiszámolása és NumericUpDown.Maximum-ban tárolása.</summary>
    public void UpdateFontSizeMaximum()
    {
        // Needs the main form for the display width; without it the previous Maximum stays.
        if (_mainForm == null)
            return;

        // Uses the combo selection first, then the saved family, then Arial, so it also works
        // before the combo is filled.
        var fontFamily = new Avalonia.Media.FontFamily(
            CmbFontFamily.SelectedItem as string
            ?? _settings?.FontFamily
            ?? "Arial");

        // Legszélesebb óraforma: mindhárom pár ugyanazt a számjegyet kapja (pl. "88:88:88")
        double max = 0;
        // Glyph widths differ per digit in proportional fonts, so every digit is measured and the
        // widest result sets the limit.
        for (char c = '0'; c <= '9'; c++)
        {
            string probe = $"{c}{c}:{c}{c}:{c}{c}";
            // Measured at size 100, since width scales linearly with font size and can be scaled
            // from there.
            var tb = new TextBlock { Text = probe, FontFamily = fontFamily, FontSize = 100 };
            tb.Measure(Avalonia.Size.Infinity);
            max = Math.Max(max, tb.DesiredSize.Width);
        }
        // A font that measures to zero width would cause a division by zero, so the old maximum is
        // kept.
        if (max <= 0)
            return;

        // Scales the size-100 width to 95% of the display. For example, a 1920 DIP display and a
        // widest probe of 400 give 100*1920*0.95/400 = 456 DIP.
        double maxFontPt = 100 * _mainForm.GetDisplayWidthDip() * 0.95 / max;
        // Converts DIP to points (72/96), so 456 DIP becomes floor(342) = 342 pt. The result is
        // never below 1.
        double maximum = Math.Max(1, System.Math.Floor(maxFontPt * 72.0 / 96.0));

        NumFontSize.Maximum = (decimal)maximum;

        ToolTip.SetTip(NumFontSize, Services.Loc.F("Font size of the timer (max {0}: 95% of the display width)\nScroll: ±1 | Ctrl+Scroll: ±5 | Shift+Scroll: ±10", maximum.ToString("0")));
    }

    private void ComboFontFamily_Changed(object? sender, SelectionChangedEventArgs e)
    {
        // While _loading is set, the combo is filled from the stored settings, and saving then
        // would write back half-restored values.
        if (_loading)
            return;

        UpdateFontSizeMaximum();
        SaveSettings();
    }

    private void NumFontSize_ValueChanged(object? sender, NumericUpDownValueChangedEventArgs e)
    {
        if (!_loading)
            SaveSettings();
    }

    private void SaveSettings()
    {
        if (_settings == null || _mainForm == null)
            return;

        if (CmbFontFamily.SelectedItem is string selectedFontName)
            _settings.FontFamily = selectedFontName;

        // A cleared NumericUpDown yields null, which is saved as 100; decimals are truncated.
        _settings.FontSize = (int)(NumFontSize.Value ?? 100);
        // Saves the colour held in _selectedColor, which only the colour-picker handler changes.
        _settings.FontColor = _selectedColor;

        _settings.Save();

        _mainForm.FrissitKijelzoFormot();
    }

    private async void BtnColorPicker_Click(object? sender, RoutedEventArgs e)
    {
        // A cancelled dialog returns null and leaves the colour and settings unchanged.
        var picked = await ColorPickerDialog.PickAsync(this, _selectedColor);
        if (picked == null)
            return;

        _selectedColor = picked.Value;
        BtnColorPicker.Background = new Avalonia.Media.SolidColorBrush(_selectedColor);
        SaveSettings();
    }

    private async void BtnPictureBoxColor_Click(object? sender, RoutedEventArgs e)
    {
        if (_settings == null || _mainForm == null)
            return;

        var picked = await ColorPickerDialog.PickAsync(this, _settings.PictureBoxBackColor);
        if (picked == null)
            return;

        BtnPictureBoxColor.Background = new Avalonia.Media.SolidColorBrush(picked.Value);
        _settings.PictureBoxBackColor = picked.Value;
        _settings.Save();
        _mainForm.FrissitKijelzoFormot();
    }

    private async void BtnSelectImage_Click(object? sender, RoutedEventArgs e)
    {
        if (_settings == null || _mainForm == null)
            return;

        // Single-file picker limited to .jpg and .png patterns.
        var files = await StorageProvider.OpenFilePickerAsync(new FilePickerOpenOptions
        {
            Title = Loc.T("Select an image"),
            AllowMultiple = false,
            FileTypeFilter = new[] { new FilePickerFileType(Loc.T("Image Files (*.jpg;*.png)")) { Patterns = new[] { "*.jpg", "*.png" } } }
        });

        // TryGetLocalPath gives null for storage items with no local path, and that case is
        // treated like a cancelled pick.
        string? selected = files.Count > 0 ? files[0].TryGetLocalPath() : null;

        if (string.IsNullOrEmpty(selected))
            return;

        _settings.SelectedImage = selected;
        _settings.Save();
        // The button shows only the file name, while the full path is saved.
        BtnSelectImage.Content = System.IO.Path.GetFileName(selected);
        _mainForm.FrissitKijelzoFormot();
    }

    private void BtnClearImage_Click(object? sender, RoutedEventArgs e)
    {
        if (_settings == null || _mainForm == null)
            return;

        // An empty string means no background image, and the button label is reset to match.
        _settings.SelectedImage = string.Empty;
        _settings.Save();
        BtnSelectImage.Content = Loc.T("Select image");
        _mainForm.FrissitKijelzoFormot();
    }

    // ------------------------------------------------------------------ H2R panel
    private async Task LoadH2RProjectsAsync()
    {
        // A failed fetch yields null, which FillH2RProjects ignores, so the current lists stay as
        // they are.
        string? body = await FetchH2RProjectsAsync();
        FillH2RProjects(body);
    }

    private static async Task<string?> FetchH2RProjectsAsync()
    {
        try
        {
            using HttpResponseMessage resp = await Services.HttpClients.H2R.GetAsync("http://localhost:4001/api/projects");
            // Any network or read error below becomes null.
            return await resp.Content.ReadAsStringAsync();
        }
        catch (System.Exception)
        {
            return null;
        }
    }

    private void FillH2RProjects(string? body)
    {
        if (body == null)
            return;

        try
        {
            // The root must be a JSON object keyed by project id; any other shape throws, and the
            // catch at the end leaves the combos unchanged.
            using var doc = System.Text.Json.JsonDocument.Parse(body);
            JsonElement root = doc.RootElement;

            var names = new System.Collections.Generic.List<string>();
            // Cleared before the loop, so ids from an earlier load cannot survive.
            _projectDict.Clear();

            foreach (JsonProperty prop in root.EnumerateObject())
            {
                string projektID = prop.Name;
                JsonElement projectData = prop.Value;

                string projectName = (projectData.ValueKind == JsonValueKind.Object && projectData.TryGetProperty("name", out var nv) && nv.ValueKind == JsonValueKind.String)
                    ? nv.GetString() ?? ""
                    : "";

                // Clone copies the element out of doc, which is disposed when this method ends;
                // the stored elements are read later by the selection handler.
                _projectDict[projektID] = projectData.Clone();
                // Labels follow "id (name)", or the bare id when there is no name, and FirstWord
                // relies on this format.
                names.Add(string.IsNullOrWhiteSpace(projectName) ? projektID : $"{projektID} ({projectName})");
            }

            ComboBoxH2Rprojects.Items.Clear();
            foreach (string n in names)
                ComboBoxH2Rprojects.Items.Add(n);
            if (ComboBoxH2Rprojects.Items.Count > 0)
                ComboBoxH2Rprojects.SelectedIndex = 0;

            // ha még nem töltöttünk be előzőleg állapotot, az első projekt + első grafika/elem összerendelése
            if (_mainForm != null && string.IsNullOrWhiteSpace(_mainForm.H2RprojektID))
            {
                if (ComboBoxH2Rprojects.SelectedItem is string h2RprojektSel)
                {
                    // Runs only when no project id is stored yet, so an existing link is never
                    // overwritten by the first project.
                    _mainForm.H2RprojektID = FirstWord(h2RprojektSel);
                    if (CuesCombobox.SelectedItem is string h2RgrafikaSel)
                    {
                        _mainForm.H2Rgrafika = FirstWord(h2RgrafikaSel);
                    }
                    if (ElementsCombobox.SelectedItem is string h2RtartalomtipusSel)
                    {
                        _mainForm.H2Rgrafika_tartalomtipus = h2RtartalomtipusSel;
                    }
                }
            }
        }
        catch (System.Exception)
        {
        }
    }

    /// <summary>
    /// Takes the id from an "id (label)" item, e.g. "p7 (News)" gives "p7".
    /// </summary>
    private static string FirstWord(string s) => s.Split(' ')[0];

    /// <summary>
    /// Pushes the stored toggles and the project, cue and element links from _mainForm back into
    /// the controls.
    /// </summary>
    private void H2Ratvetel()
    {
        if (_mainForm == null)
            return;

        ToggleH2RMmss.IsChecked = _mainForm.H2RMmssToggle_aktiv;
        ToggleH2REnable.IsChecked = _mainForm.H2REnableToggle_aktiv;

        // With no stored project there is nothing to match, so only the toggles are set.
        if (string.IsNullOrWhiteSpace(_mainForm.H2RprojektID))
            return;

        // project — az első szó a projektID
        for (int i = 0; i < ComboBoxH2Rprojects.Items.Count; i++)
        {
            // Matches the id plus a space, or the whole item, so a stored "12" selects "12 (Live)"
            // but not "123 (Live)".
            if ((ComboBoxH2Rprojects.Items[i]?.ToString() ?? "") is var s && (s.StartsWith(_mainForm.H2RprojektID + " ") || s == _mainForm.H2RprojektID))
            {
                ComboBoxH2Rprojects.SelectedIndex = i;
                break;
            }
        }

        // cue — az első szó a cueID, a többi a címke
        for (int i = 0; i < CuesCombobox.Items.Count; i++)
        {
            // Uses the same prefix rule as for projects.
            if ((CuesCombobox.Items[i]?.ToString() ?? "") is var s && (s.StartsWith(_mainForm.H2Rgrafika + " ") || s == _mainForm.H2Rgrafika))
            {
                CuesCombobox.SelectedIndex = i;
                break;
            }
        }

        // element
        for (int i = 0; i < ElementsCombobox.Items.Count; i++)
        {
            // Element items are raw field names, so exact equality is used.
            if (ElementsCombobox.Items[i]?.ToString() == _mainForm.H2Rgrafika_tartalomtipus)
            {
                ElementsCombobox.SelectedIndex = i;
                return;
            }
        }
    }

    private void ComboBoxH2Rprojects_SelectionChanged(object? sender, SelectionChangedEventArgs e)
    {
        // Items are cleared when the project list is rebuilt, which leaves no selection and makes
        // this return early.
        if (ComboBoxH2Rprojects.SelectedItem is not string raw)
            return;

        string projectid = FirstWord(raw);
        if (!_projectDict.TryGetValue(projectid, out var projectData))
            return;

        // -------- fill CuesCombobox
        _cueDict.Clear();
        CuesCombobox.Items.Clear();

        // A project without a "cues" array leaves the cue box empty, which in turn empties the
        // element box.
        if (projectData.ValueKind == JsonValueKind.Object && projectData.TryGetProperty("cues", out JsonElement cues) && cues.ValueKind == JsonValueKind.Array)
        {
            foreach (JsonElement cue in cues.EnumerateArray())
            {
                if (cue.ValueKind != JsonValueKind.Object)
                    continue;

                string type = cue.TryGetProperty("type", out var tv) && tv.ValueKind == JsonValueKind.String ? tv.GetString() ?? "" : "";
                if (!CueTypesFilter.Contains(type))
                    continue;

                string cueId = cue.TryGetProperty("id", out var cv) && cv.ValueKind == JsonValueKind.String ? cv.GetString() ?? "" : "";
                string cname = cue.TryGetProperty("label", out var lv) && lv.ValueKind == JsonValueKind.String ? lv.GetString() ?? "" : "";

                // A cue without an id is stored under the empty key, and a later cue with the same
                // id replaces the earlier one in the dictionary, though both items stay in the
                // list.
                _cueDict[cueId] = cue.Clone();
                CuesCombobox.Items.Add(string.IsNullOrWhiteSpace(cname) ? cueId : $"{cueId} ({cname})");
            }
        }

        if (CuesCombobox.Items.Count > 0)
            CuesCombobox.SelectedIndex = 0;

        if (!_loading && _mainForm != null)
        {
            _mainForm.H2RprojektID = projectid;
            if (CuesCombobox.SelectedItem is string s)
                _mainForm.H2Rgrafika = FirstWord(s);
            if (ElementsCombobox.SelectedItem is string s2)
                _mainForm.H2Rgrafika_tartalomtipus = s2;
        }
    }

    private void CuesCombobox_SelectionChanged(object? sender, SelectionChangedEventArgs e)
    {
        // Cleared first, so a missing or unknown cue always leaves the element box empty.
        ElementsCombobox.Items.Clear();

        if (CuesCombobox.SelectedItem is not string raw)
            return;

        string cueid = FirstWord(raw);
        if (!_cueDict.TryGetValue(cueid, out var data))
            return;

        // csak body/text/headline/message mezők
        foreach (JsonProperty prop in data.EnumerateObject())
        {
            string key = prop.Name.ToLowerInvariant();
            // Case-insensitive substring test, e.g. "bodyText" lowers to "bodytext" and matches
            // "body"; the original spelling is what gets added.
            if (key.Contains("body") || key.Contains("text") || key.Contains("headline") || key.Contains("message"))
                ElementsCombobox.Items.Add(prop.Name);
        }

        if (ElementsCombobox.Items.Count > 0)
            ElementsCombobox.SelectedIndex = 0;

        if (!_loading && _mainForm != null)
        {
            _mainForm.H2Rgrafika = cueid;
            if (ElementsCombobox.SelectedItem is string s)
                _mainForm.H2Rgrafika_tartalomtipus = s;
        }
    }

    /// <summary>
    /// H2R Graphics has no address setting (it is always localhost:4001), so checking it means
    /// asking it for its projects again. As on opening, the lists are refilled with _loading set
    /// and the chosen project, cue and field are put back; an unreachable H2R changes nothing.
    /// </summary>
    private async Task ReloadH2RProjectsAsync()
    {
        string? json = await FetchH2RProjectsAsync();
        _loading = true;
        FillH2RProjects(json);
        H2Ratvetel();
        _loading = false;
    }

    // ------------------------------------------------------------------ vMix panel
    /// <summary>
    /// Fills the input list with the title inputs of the vMix API at the current address and
    /// selects the saved input (the first one when none is saved). A failed request, an empty list
    /// or a saved input that is gone shows its text in the status line.
    /// </summary>
    private async Task LoadVmixInputsAsync()
    {
        string address = _mainForm.VMixIPandPort;
        string status = "";
        try
        {
            _vmixInputs = await VmixApi.GetTitleInputsAsync(address);
        }
        catch (Exception)
        {
            _vmixInputs = new();
            status = "vMix is not available at {0}";
        }

        VmixInputComboBox.Items.Clear();
        foreach (VmixTitleInput input in _vmixInputs)
            VmixInputComboBox.Items.Add(input);

        string saved = _mainForm.VmixInput_adat ?? "";
        VmixTitleInput? match = _vmixInputs.Find(i => i.Title == saved);
        if (status.Length == 0 && _vmixInputs.Count == 0)
            status = "No title input found in vMix";
        else if (status.Length == 0 && match == null && saved.Length > 0)
            status = "The saved input \"{0}\" is not found in vMix";
        VmixInputComboBox.SelectedItem = match ?? (saved.Length == 0 && _vmixInputs.Count > 0 ? _vmixInputs[0] : null);
        ShowVmixStatus(status, status.StartsWith("vMix") ? address : saved);
    }

    private void VmixInputComboBox_SelectionChanged(object? sender, SelectionChangedEventArgs e)
    {
        TextBlockComboBox.Items.Clear();
        if (VmixInputComboBox.SelectedItem is not VmixTitleInput input)
            return;

        foreach (string name in input.TextNames)
            TextBlockComboBox.Items.Add(name);
        if (!_loading)
        {
            // The title is what SetText names as Input on every tick.
            _settings.VmixInputTitle = input.Title;
            _settings.Save();
            _mainForm.VmixInput_adat = input.Title;
        }
        // The saved field is kept when this input has it, otherwise its first field is taken.
        string saved = _mainForm.SelectedTextBlock_adat ?? "";
        TextBlockComboBox.SelectedItem = input.TextNames.Contains(saved) ? saved : input.TextNames[0];
    }

    private void TextBlockComboBox_SelectionChanged(object? sender, SelectionChangedEventArgs e)
    {
        if (_loading || TextBlockComboBox.SelectedItem is not string name)
            return;

        _settings.SelectedTextBlock = name;
        _settings.Save();
        _mainForm.SelectedTextBlock_adat = name;
    }

    /// <summary>
    /// The format is kept with its value, so OnLanguageChanged can show it again in the new
    /// language; an empty format hides the line.
    /// </summary>
    private void ShowVmixStatus(string format, object? arg)
    {
        _vmixStatusFormat = format;
        _vmixStatusArg = arg;
        LabelVmixStatus.Text = format.Length == 0 ? "" : Loc.F(format, arg);
        LabelVmixStatus.IsVisible = format.Length > 0;
    }

    // ------------------------------------------------------------------ VU Titler panel
    /// <summary>
    /// Fills the template list with the templates that hold a text block (read from /json) and
    /// selects the saved one, as LoadVmixInputsAsync does for vMix.
    /// </summary>
    private async Task LoadTitlerTemplatesAsync()
    {
        string address = _mainForm.TitlerIPandPort;
        string status = "";
        System.Collections.Generic.List<TitlerTemplate> templates;
        try
        {
            templates = await TitlerApi.GetTemplatesAsync(address);
        }
        catch (Exception)
        {
            templates = new();
            status = "VU Titler is not available at {0}";
        }

        TitlerTemplateComboBox.Items.Clear();
        foreach (TitlerTemplate template in templates)
            TitlerTemplateComboBox.Items.Add(template);

        string saved = _mainForm.TitlerTemplate_adat ?? "";
        TitlerTemplate? match = templates.Find(t => t.Name == saved);
        if (status.Length == 0 && templates.Count == 0)
            status = "No loaded template with a text block found in VU Titler";
        else if (status.Length == 0 && match == null && saved.Length > 0)
            status = "The saved template \"{0}\" is not loaded in VU Titler";
        TitlerTemplateComboBox.SelectedItem = match ?? (saved.Length == 0 && templates.Count > 0 ? templates[0] : null);
        ShowTitlerStatus(status, status.StartsWith("VU") ? address : saved);
    }

    private void TitlerTemplateComboBox_SelectionChanged(object? sender, SelectionChangedEventArgs e)
    {
        TitlerTextBlockComboBox.Items.Clear();
        if (TitlerTemplateComboBox.SelectedItem is not TitlerTemplate template)
            return;

        foreach (string block in template.TextBlocks)
            TitlerTextBlockComboBox.Items.Add(block);
        if (!_loading)
        {
            _settings.TitlerTemplate = template.Name;
            _settings.Save();
            _mainForm.TitlerTemplate_adat = template.Name;
        }
        string saved = _mainForm.TitlerTextBlock_adat ?? "";
        TitlerTextBlockComboBox.SelectedItem = template.TextBlocks.Contains(saved) ? saved : template.TextBlocks[0];
    }

    private void TitlerTextBlockComboBox_SelectionChanged(object? sender, SelectionChangedEventArgs e)
    {
        if (_loading || TitlerTextBlockComboBox.SelectedItem is not string block)
            return;

        _settings.TitlerTextBlock = block;
        _settings.Save();
        _mainForm.TitlerTextBlock_adat = block;
    }

    private void ShowTitlerStatus(string format, object? arg)
    {
        _titlerStatusFormat = format;
        _titlerStatusArg = arg;
        LabelTitlerStatus.Text = format.Length == 0 ? "" : Loc.F(format, arg);
        LabelTitlerStatus.IsVisible = format.Length > 0;
    }

    /// <summary>
    /// The key goes with every settext call; unchanged text saves nothing.
    /// </summary>
    private void ApplyTitlerKey()
    {
        string key = (TextBoxTitlerKey.Text ?? "").Trim();
        if (key == _settings.TitlerKey)
            return;

        _settings.TitlerKey = key;
        _settings.Save();
        _mainForm.TitlerKey_adat = key;
    }

    private void ToggleTitlerEnable_CheckedChanged(object? sender, EventArgs e)
    {
        if (_loading)
            return;

        _settings.TitlerEnable = ToggleTitlerEnable.IsChecked;
        _settings.Save();
        // Shows the status row on the main window and starts (or stops) its periodic check.
        _mainForm.SetTitlerEnabled(ToggleTitlerEnable.IsChecked);
    }

    private void ToggleTitlerMmss_CheckedChanged(object? sender, EventArgs e)
    {
        if (_loading)
            return;

        _settings.TitlerMmss = ToggleTitlerMmss.IsChecked;
        _settings.Save();
        _mainForm.TitlerMmss_aktiv = ToggleTitlerMmss.IsChecked;
    }

    /// <summary>
    /// host[:port]: an IPv4 address or a host name, and a port of 1..65535. A host of digits and
    /// dots only must be a whole IPv4 address, so "192.168.1" and "300.1.1.1" are refused.
    /// </summary>
    private static bool IsValidAddress(string address)
    {
        string host = address;
        int colon = address.LastIndexOf(':');
        if (colon >= 0)
        {
            if (!int.TryParse(address[(colon + 1)..], System.Globalization.NumberStyles.None, System.Globalization.CultureInfo.InvariantCulture, out int port) || port < 1 || port > 65535)
                return false;
            host = address[..colon];
        }

        if (host.Length > 0 && host.All(c => char.IsAsciiDigit(c) || c == '.'))
            return host.Split('.').Length == 4 && System.Net.IPAddress.TryParse(host, out _);
        return Uri.CheckHostName(host) == UriHostNameType.Dns;
    }

    // ------------------------------------------------------------------ timer panel
    /// <summary>
    /// Public, because the main window turns centring off when the timer is dragged: the toggle
    /// follows without its handler saving again.
    /// </summary>
    public void SetAlignCentreToggleSilently(bool value)
    {
        ToggleTimerCentre.CheckedChanged -= ToggleTimerCentre_CheckedChanged;
        ToggleTimerCentre.IsChecked = value;
        ToggleTimerCentre.CheckedChanged += ToggleTimerCentre_CheckedChanged;
    }

    private void ToggleTimerCentre_CheckedChanged(object? sender, EventArgs e)
    {
        if (_loading)
            return;

        _settings.AlignCentre = ToggleTimerCentre.IsChecked;
        _settings.Save();
        _mainForm.AlignCentre_aktiv = ToggleTimerCentre.IsChecked;
        _mainForm.FrissitKijelzoFormot();
    }

    private void ToggleFlashesTimer_CheckedChanged(object? sender, EventArgs e)
    {
        if (_loading)
            return;

        _settings.TimerFlashes = ToggleFlashesTimer.IsChecked;
        _settings.Save();
        _mainForm.TimerFlashes_aktiv = ToggleFlashesTimer.IsChecked;
    }

    /// <summary>
    /// Not held back by _loading, as in the Visual Basic program: restoring a running refresh
    /// only calls the start, which returns at once.
    /// </summary>
    private void ToggleBackgroundRefresh_CheckedChanged(object? sender, EventArgs e)
    {
        if (ToggleBackgroundRefresh.IsChecked)
            _ = _mainForm.StartBackgroundImageUpdaterAsync();
        else
            _mainForm.StopBackgroundImageUpdater();
    }

    /// <summary>
    /// On starts the main window's periodic vMix check and shows its status row; off stops it and
    /// turns the indicator red with "x".
    /// </summary>
    private void ToggleVmixEnable_CheckedChanged(object? sender, EventArgs e)
    {
        if (_loading)
            return;

        if (ToggleVmixEnable.IsChecked)
        {
            _mainForm.VMixCheckTimer.Start();
        }
        else
        {
            _mainForm.VMixCheckTimer.Stop();
            _mainForm.SetVmixIndicator(false);
        }

        _settings.VMixEnableToggle = ToggleVmixEnable.IsChecked;
        _settings.Save();
        _mainForm.VMixEnableToggle_aktiv = ToggleVmixEnable.IsChecked;
    }

    private void ToggleVmixMmss_CheckedChanged(object? sender, EventArgs e)
    {
        if (_loading)
            return;

        _settings.MmssToggle = ToggleVmixMmss.IsChecked;
        _settings.Save();
        _mainForm.MmssToggle_aktiv = ToggleVmixMmss.IsChecked;
    }

    /// <summary>
    /// Scrolling steps the speed by 0.1, or by 10 with Shift; text that does not parse counts as
    /// 100.
    /// </summary>
    private void TextBoxTimerSpeed_MouseWheel(object? sender, PointerWheelEventArgs e)
    {
        if (!TryParseDouble(TextBoxTimerSpeed.Text ?? "", out double currentValue))
            currentValue = 100;

        double step = e.KeyModifiers.HasFlag(KeyModifiers.Shift) ? 10 : 0.1;
        double direction = e.Delta.Y != 0 ? e.Delta.Y : e.Delta.X;
        if (direction > 0)
            currentValue += step;
        else if (direction < 0)
            currentValue -= step;

        ApplyTimerSpeed(currentValue);
        e.Handled = true;
    }

    /// <summary>
    /// Keeps the speed within 50..200 % and hands it to the running timer at once.
    /// </summary>
    private void ApplyTimerSpeed(double speed)
    {
        double clamped = Math.Max(50, Math.Min(200, speed));
        TextBoxTimerSpeed.Text = clamped.ToString("0.0", System.Globalization.CultureInfo.InvariantCulture);
        TextBoxTimerSpeed.CaretIndex = TextBoxTimerSpeed.Text.Length;

        _mainForm.TimerSpeed_adat = clamped;
        _mainForm.SetTimerInterval();
    }

    private void DigitsOnly_TextInput(object? sender, TextInputEventArgs e)
    {
        // One character that is not a digit rejects the whole input chunk.
        if (!string.IsNullOrEmpty(e.Text) && !e.Text.All(char.IsAsciiDigit))
            e.Handled = true;
    }

    private void NumFontSize_PointerWheel(object? sender, PointerWheelEventArgs e) => StepNumeric(NumFontSize, e);

    private void NumMessageFontSize_PointerWheel(object? sender, PointerWheelEventArgs e) => StepNumeric(NumMessageFontSize, e);

    /// <summary>
    /// One notch steps by 1, Ctrl by 5 and Shift by 10, within the control's limits; setting the
    /// value runs its ValueChanged handler, which saves.
    /// </summary>
    private static void StepNumeric(NumericUpDown num, PointerWheelEventArgs e)
    {
        decimal step = e.KeyModifiers.HasFlag(KeyModifiers.Shift) ? 10 : e.KeyModifiers.HasFlag(KeyModifiers.Control) ? 5 : 1;
        double direction = e.Delta.Y != 0 ? e.Delta.Y : e.Delta.X;
        e.Handled = true;
        if (direction == 0)
            return;

        decimal value = (num.Value ?? num.Minimum) + (direction > 0 ? step : -step);
        num.Value = Math.Max(num.Minimum, Math.Min(num.Maximum, value));
    }

    // ------------------------------------------------------------------ message panel
    /// <summary>
    /// Saves the message font, size and flashing; the colours are set by their own buttons before
    /// they call this. The open display takes the new look at once.
    /// </summary>
    private void SaveMessageSettings()
    {
        // The message controls raise their handlers while InitMessageSettings fills them, and
        // saving then would store half-restored values.
        if (_loading || _settings == null || _mainForm == null)
            return;

        if (CmbMessageFontFamily.SelectedItem is string family)
            _settings.MessageFontFamily = family;
        _settings.MessageFontSize = (int)(NumMessageFontSize.Value ?? 60);
        _settings.MessageFlashMode = Math.Max(0, CmbMessageFlash.SelectedIndex);
        _settings.Save();
        _mainForm.FrissitKijelzoFormot();
    }

    private async void BtnMessageColor_Click(object? sender, RoutedEventArgs e)
    {
        var picked = await ColorPickerDialog.PickAsync(this, _settings.MessageFontColor);
        if (picked == null)
            return;

        BtnMessageColor.Background = new Avalonia.Media.SolidColorBrush(picked.Value);
        _settings.MessageFontColor = picked.Value;
        SaveMessageSettings();
    }

    /// <summary>
    /// The bar colour keeps its alpha, so the bar can be see-through.
    /// </summary>
    private async void BtnMessageBackColor_Click(object? sender, RoutedEventArgs e)
    {
        var picked = await ColorPickerDialog.PickAsync(this, _settings.MessageBackColor, allowAlpha: true);
        if (picked == null)
            return;

        BtnMessageBackColor.Background = new Avalonia.Media.SolidColorBrush(picked.Value);
        _settings.MessageBackColor = picked.Value;
        SaveMessageSettings();
    }

    private void CmbMessageFontFamily_Changed(object? sender, SelectionChangedEventArgs e)
    {
        SaveMessageSettings();
    }

    private void NumMessageFontSize_ValueChanged(object? sender, NumericUpDownValueChangedEventArgs e)
    {
        SaveMessageSettings();
    }

    private void CmbMessageFlash_Changed(object? sender, SelectionChangedEventArgs e)
    {
        SaveMessageSettings();
    }

    /// <summary>
    /// Unlike the other handlers, there is no _loading check, so restoring the toggle in H2Ratvetel
    /// also writes its value back to _mainForm.
    /// </summary>
    private void ToggleH2REnable_Changed(object? sender, System.EventArgs e)
    {
        if (_mainForm != null)
            _mainForm.H2REnableToggle_aktiv = ToggleH2REnable.IsChecked;
    }
}

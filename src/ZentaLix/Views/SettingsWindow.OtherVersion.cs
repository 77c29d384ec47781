/*
 * Loads every stored setting into the controls, then writes each user change back to
 * Settings.Default, saves it and, for most changes, pushes it at once to the second display
 * through SendCurrentConfig or a pipe message. A _loading flag keeps the change handlers silent
 * while Load fills the controls. Colour swatches open a ColorPickerWindow: its Changed event
 * previews the colour and its Confirmed event stores it. The VU Titler, vMix and H2R sections
 * query those programs, then rebuild their dropdowns from the cached results and restore the saved
 * choice, falling back to the first entry.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.Json;
using Avalonia.Controls;
using Avalonia.Controls.Primitives;
using Avalonia.Input;
using Avalonia.Interactivity;
using Avalonia.Media;
using Avalonia.Media.Immutable;
using Avalonia.Platform.Storage;
using VideoUtilities.Core;
using ZentaLix.Controls;
using ZentaLix.Core;

namespace ZentaLix.Views;

// Settings dialog of VU Timer: all settings, a colour picker swatch each, a background-image picker
// and the toggles for the integrations
public partial class SettingsWindow : Window
{
    /// <summary>
    /// Starts true so that the IsCheckedChanged handlers, raised while Load assigns the stored
    /// toggle values, return early instead of saving and sending those same values back.
    /// </summary>
    private bool _loading = true;
    // a NumericUpDown edit counts only on commit: Enter applies, losing focus
    // refreshes the shown value without applying (_numberCommit tells the two apart)
    private bool _numberCommit;

    /// <summary>
    /// The interface text is applied before Load fills the controls. _loading is cleared last, so
    /// user edits count only after every control holds its stored value.
    /// </summary>
    public SettingsWindow()
    {
        InitializeComponent();
        ApplyI18n();
        Icon = AppIcons.Create();
        Load();
        _loading = false;
    }

    /// <summary>
    /// Nothing is saved or sent here because _loading is still true. Unknown or out-of-range stored
    /// values fall back to a fixed default instead of leaving a control blank.
    /// </summary>
    private void Load()
    {
        // Both font dropdowns list the same system font names, so a stored family name selects its
        // entry by string equality.
        foreach (FontFamily font in FontManager.Current.SystemFonts)
        {
            CmbFontFamily.Items.Add(font.Name);
            CmbMessageFontFamily.Items.Add(font.Name);
        }

        CmbFontFamily.SelectedItem = Settings.Default.FontFamily;
        CmbMessageFontFamily.SelectedItem = Settings.Default.MessageFontFamily;
        // A stored family missing from this machine leaves SelectedIndex at -1, and the selection
        // then falls back to Segoe UI.
        if (CmbFontFamily.SelectedIndex == -1)
            CmbFontFamily.SelectedItem = "Segoe UI";
        if (CmbMessageFontFamily.SelectedIndex == -1)
            CmbMessageFontFamily.SelectedItem = "Segoe UI";

        NumFontSize.Value = (decimal)Settings.Default.FontSize;
        NumMessageFontSize.Value = (decimal)Settings.Default.MessageFontSize;
        BtnColorPicker.Background = IndexColor(Settings.Default.TimerFontColor);
        BtnMessageColor.Background = IndexColor(Settings.Default.MessageFontColor);
        BtnPictureBoxColor.Background = IndexColor(Settings.Default.PictureBoxBackColor);
        // The message bar colour is rebuilt from four separately stored channels, alpha included.
        BtnMessageBackColor.Background = FromArgb(Settings.Default.MessageBackColorRed, Settings.Default.MessageBackColorGreen,
            Settings.Default.MessageBackColorBlue, Settings.Default.MessageBackColorAlpha);

        int flash = Settings.Default.MessageFlash;
        // Only 0, 1 and 2 match the three dropdown items (Off, 3 times, Continuous); any other
        // stored number shows Off, so 5 gives index 0.
        CmbMessageFlash.SelectedIndex = flash is < 0 or > 2 ? 0 : flash;

        // Invariant culture keeps the decimal point on every locale, so a speed of 100 is shown as
        // 100.0.
        TextBoxTimerSpeed.Text = Settings.Default.TimerSpeed.ToString("0.0", CultureInfo.InvariantCulture);
        TextBoxBackgroundRefresh.Text = Settings.Default.BackgroundRefresh.ToString(CultureInfo.InvariantCulture);
        ToggleTimerCentre.IsChecked = Settings.Default.TimerStartCentre;
        ToggleFlashesTimer.IsChecked = Settings.Default.TimerFlashesEnabled;
        ToggleBackgroundRefresh.IsChecked = Settings.Default.EnableBackgroundRefresh;

        TextBoxTitlerAddress.Text = Settings.Default.TitlerAddress;
        TextBoxTitlerKey.Text = Settings.Default.TitlerControlKey;
        ToggleTitlerEnable.IsChecked = Settings.Default.TitlerEnable;
        ToggleTitlerMmss.IsChecked = Settings.Default.TitlerInMinute;

        TextBoxVmixIp.Text = Settings.Default.VmixAddress;
        ToggleVmixEnable.IsChecked = Settings.Default.VmixEnable;
        ToggleVmixMmss.IsChecked = Settings.Default.VmixInMinute;

        ToggleH2REnable.IsChecked = Settings.Default.H2REnable;
        ToggleH2RMmss.IsChecked = Settings.Default.H2RInMinute;

        // the language dropdown: "System default" plus the available languages; the user interface
        // and the user manual follow Language (re-read by App on the next start or open)
        CmbLanguage.Items.Add(Strings.Get(Strings.SettingsLanguageSystem));
        foreach (var (_, name) in Strings.AvailableLanguages())
            CmbLanguage.Items.Add(name);
        // FindIndex gives -1 when the stored code matches no language, and adding 1 then lands on
        // entry 0, System default. A match at index 1 of the language list selects dropdown entry
        // 2, because System default takes entry 0.
        int index = Strings.AvailableLanguages().FindIndex(
            language => language.Code.Equals(Settings.Default.Language, StringComparison.OrdinalIgnoreCase));
        CmbLanguage.SelectedIndex = index + 1;

        // titler panel tooltip (links), the template list and the status line
        ToolTip.SetTip(PanelTitler, TitlerLinksTooltip());
        ToolTip.SetTip(LabelTitler, TitlerLinksTooltip());
        PopulateTitlerTemplates();
        RefreshTitlerStatus();
    }

    // one-line remote link tooltip: LAN first, then WAN when resolved
    private static string TitlerLinksTooltip()
    {
        // With a resolved WanLink the two formatted links are joined by a spaced bar; with an
        // empty WanLink only the LAN link is returned.
        string links = UiText.Get(UiText.TitlerLink, Titler.LocalLink());
        string wan = Titler.WanLink;
        return string.IsNullOrEmpty(wan) ? links : $"{links}  |  {UiText.Get(UiText.TitlerLink, wan)}";
    }

    // fill the template dropdown with the snapshot / cached templates, marking the one that will
    // be filled when NO template is selected (every text-block template)
    private void PopulateTitlerTemplates()
    {
        // The current choice is read before the items are cleared, so it can be selected again
        // afterwards.
        string selected = SelectedTitlerTemplate;
        TitlerTemplateComboBox.Items.Clear();
        // Entries are sorted by template name, and the entry with an empty template name is shown
        // as AllTemplatesLabel.
        foreach (string name in Titler.EntrySource().Select(entry => entry.Template).OrderBy(name => name))
            TitlerTemplateComboBox.Items.Add(name == "" ? AllTemplatesLabel : name);
        // A saved template missing from the current entries still gets an item of its own, so the
        // list shows that it is gone instead of quietly switching to another template.
        if (selected != "" && !Titler.EntrySource().Any(entry => entry.Template == selected))
            TitlerTemplateComboBox.Items.Add(SelectedTemplateGoneLabel(selected));
        TitlerTemplateComboBox.SelectedItem = selected == "" ? AllTemplatesLabel : selected;
        // When no item text equals the wanted one, the first item is selected, so a non-empty list
        // never shows a blank choice.
        if (TitlerTemplateComboBox.SelectedIndex == -1 && TitlerTemplateComboBox.Items.Count > 0)
            TitlerTemplateComboBox.SelectedIndex = 0;
    }

    // put the current template/module choice back: the user's (possibly offline) selection when
    // it is valid, otherwise the first template of the list with its first text-block module
    private void FillTitlerChoiceFromNames()
    {
        string wantedName = SelectedTitlerTemplate;
        var entries = Titler.EntrySource();
        // An empty saved name skips matching. The alphabetically first entry is then used and
        // written back as the selection.
        TitlerEntry? match = wantedName != "" ? entries.FirstOrDefault(entry => entry.Template == wantedName) : null;
        if (match == null)
        {
            match = entries.OrderBy(entry => entry.Template).FirstOrDefault();
            if (match != null)
                SelectedTitlerTemplate = match.Template;
        }

        // With no entries at all the text-block dropdown keeps its previous items.
        if (match == null)
            return;
        string wantedModuleId = SelectedTitlerTextBlock;
        TitlerTextBlockComboBox.Items.Clear();
        // Each module is shown as its name plus its id in brackets: a module Clock with id 3
        // becomes Clock [3]. The same text is built below to select it.
        foreach (TitlerModule entryModule in match.Modules)
            TitlerTextBlockComboBox.Items.Add(entryModule.Name + " [" + entryModule.Id + "]");
        // The saved module id wins while the template still has it; otherwise the first module is
        // taken and its id stored.
        TitlerModule? module = match.Modules.FirstOrDefault(m => m.Id == wantedModuleId) ?? match.Modules.FirstOrDefault();
        if (module != null)
        {
            SelectedTitlerTextBlock = module.Id;
            TitlerTextBlockComboBox.SelectedItem = module.Name + " [" + module.Id + "]";
            if (TitlerTextBlockComboBox.SelectedIndex == -1 && TitlerTextBlockComboBox.Items.Count > 0)
                TitlerTextBlockComboBox.SelectedIndex = 0;
        }
    }

    // the status line: last query result (green/red)
    private void RefreshTitlerStatus()
    {
        const string notInstalled = "VU Titler is not installed but it can be downloaded here: ";
        string notYetQueried = "The \"VU Titler\" is not installed or the \"" +
            "Windows Firewall\" is blocking port 2719." + Strings.TitlerSwitchoverHint;
        const string noWs2719 = "Please install the VU Titler from here: ";
        const string cannotGet = "Cannot get a proper answer from VU Titler. Check both the VU Titler IP address and the key power.";

        // Red is cleared first and set again only in the last branch, so green and red are never
        // set together.
        LabelTitlerStatus.Classes.Set("green", _titlerStatus == TitlerData.VersionMessageFoundAndGoodVersion);
        LabelTitlerStatus.Classes.Set("red", false);
        // Both found-version states show the version text; the old-version state differs from the
        // good one only by not being green.
        if (_titlerStatus is TitlerData.VersionMessageFoundAndGoodVersion or TitlerData.VersionMessageFoundAndOldVersion)
            LabelTitlerStatus.Text = AppVersion;
        else if (_titlerStatus is TitlerData.NoConnectionFound or TitlerData.FirewallBlocked)
            LabelTitlerStatus.Text = notInstalled;
        else
        {
            // Every status not handled above ends in red, and any unlisted code shows cannotGet.
            LabelTitlerStatus.Text = _titlerStatus switch
            {
                TitlerData.VersionMessageFoundButNo2719 => noWs2719,
                TitlerData.VersionMessageNotYetFound => notYetQueried,
                _ => cannotGet
            };
            LabelTitlerStatus.Classes.Set("red", true);
        }
        // The line is hidden whenever the chosen text is empty.
        LabelTitlerStatus.IsVisible = LabelTitlerStatus.Text != "";
    }

    // /json query: fill the template and text-block dropdowns
    private async void ButtonTitlerRefresh_OnClick(object? sender, RoutedEventArgs e)
    {
        // The query is awaited, so the entries and TitlerStatusCode read afterwards come from this
        // refresh.
        _ = await Titler.RefreshState();
        TitlerRefresh = true;
        // Templates are listed first. FillTitlerChoiceFromNames may then replace a missing choice
        // with the first entry and fill the text-block list.
        PopulateTitlerTemplates();
        FillTitlerChoiceFromNames();
        _titlerStatus = Titler.TitlerStatusCode;
        RefreshTitlerStatus();
    }

    // "Auto" buttons: restore the program-generated defaults
    private void ButtonTitlerIpAuto_OnClick(object? sender, RoutedEventArgs e)
    {
        // An empty address and key mean the automatically detected IP. Both the boxes and the
        // stored values are cleared before the address is applied.
        TextBoxTitlerAddress.Text = "";
        TextBoxTitlerKey.Text = "";
        Settings.Default.TitlerAddress = "";
        Settings.Default.TitlerControlKey = "";
        ApplyTitlerAddress();
        // The query is started without being awaited, so the status line drawn next comes from the
        // stored _titlerStatus, not from this query.
        _ = Titler.RefreshState();
        RefreshTitlerStatus();
    }

    private void ButtonVmixIpAuto_OnClick(object? sender, RoutedEventArgs e)
    {
        // Same order as for VU Titler: clear, apply, start the query without waiting, then redraw
        // the status.
        TextBoxVmixIp.Text = "";
        Settings.Default.VmixAddress = "";
        ApplyVmixAddress();
        _ = Vmix.Refresh();
        RefreshVmixStatus();
    }

    // H2R refresh: fill the project dropdown, then the cues, choosing the project currently shown
    // (Settings.H2RProject, falling back to the first project)
    private async void ButtonH2RRefresh_OnClick(object? sender, RoutedEventArgs e)
    {
        // The project list is rebuilt after the awaited refresh. With no projects the method
        // stops, and the cue list keeps its previous items.
        _ = await H2RGraphics.RefreshProjects();
        ComboBoxH2Rprojects.Items.Clear();
        foreach (H2RProject h2RProject in H2RGraphics.H2Rprojects)
            ComboBoxH2Rprojects.Items.Add(h2RProject.Name);
        if (ComboBoxH2Rprojects.Items.Count == 0)
            return;

        string wanted = SelectedH2RProject;
        // The saved project is selected while it is still listed; otherwise, or when the saved
        // name is empty, the first project is selected.
        ComboBoxH2Rprojects.SelectedItem = wanted is not ""
            ? H2RGraphics.H2Rprojects.FirstOrDefault(p => p.Name == wanted) is { } current ? current.Name : H2RGraphics.H2Rprojects[0].Name
            : H2RGraphics.H2Rprojects[0].Name;
        // selecting may raise SelectionChanged, only refresh here when it didn't
        if (ComboBoxH2Rprojects.SelectedIndex >= 0
            && H2RGraphics.H2Rprojects.FirstOrDefault(p => p.Name == (string?)ComboBoxH2Rprojects.SelectedItem)?.Cues.Count == 0
            && await H2RGraphics.GetCues())
            ComboBoxH2Rprojects_OnSelectionChanged(null, null);
    }

    // fill the cues dropdown of the selected project, keeping the cue currently shown (Settings.H2RCue),
    // then the project/cue migration: the chosen project moves to the head for the next start
    private void FillCues()
    {
        // A project missing from the list and a project with no cues end the same way: the cue
        // list is emptied and nothing is stored.
        if (H2RGraphics.H2Rprojects.FirstOrDefault(p => p.Name == (string?)ComboBoxH2Rprojects.SelectedItem) is not { Cues.Count: > 0 } project)
        {
            CuesCombobox.Items.Clear();
            return;
        }
        CuesCombobox.Items.Clear();
        foreach (H2RCue cue in project.Cues)
            CuesCombobox.Items.Add(cue.Name);
        CuesCombobox.SelectedItem = project.Cues.Any(c => c.Name == SelectedH2RCue) ? SelectedH2RCue : project.Cues[0].Name;

        // SetH2RCueToFirst gets the saved project and cue only when a project name is saved.
        string wanted = SelectedH2RProject;
        if (wanted != "")
            Settings.SetH2RCueToFirst(wanted, SelectedH2RCue);
    }

    /// <summary>
    /// Also called directly from ButtonH2RRefresh_OnClick with null arguments, which FillCues never
    /// reads.
    /// </summary>
    private void ComboBoxH2Rprojects_OnSelectionChanged(object? sender, SelectionChangedEventArgs? e)
        => FillCues();

    // pick a colour with an in-app picker (Avalonia has no system colour dialog)
    private void BtnColorPicker_OnClick(object? sender, RoutedEventArgs e)
        => PickColor(BtnColorPicker, (BtnColorPicker.Background as ISolidColorBrush)?.Color ?? Colors.White);

    private void BtnMessageColor_OnClick(object? sender, RoutedEventArgs e)
        => PickColor(BtnMessageColor, (BtnMessageColor.Background as ISolidColorBrush)?.Color ?? Colors.White);

    // the picker reports the colour continuously while dragging: live preview, the colour is
    // persisted only once it is confirmed
    private void PickColor(Button button, Color startColor)
    {
        // Both handlers capture the given button, so one method serves the timer, message and
        // background swatches.
        var picker = new ColorPickerWindow(startColor);
        picker.Changed += color => button.Background = new ImmutableSolidColorBrush(color);
        picker.Confirmed += color => SetColor(button, color);

        // With a host window the picker opens as a dialog owned by it. ShowDialog is not awaited,
        // so this method returns at once either way.
        var host = (Window?)VisualRoot;
        if (host != null)
            picker.ShowDialog(host);
        else
            picker.Show();
    }

    /// <summary>
    /// Black is the fallback start colour here, matching the background swatch's default in the
    /// layout.
    /// </summary>
    private void BtnPictureBoxColor_OnClick(object? sender, RoutedEventArgs e)
        => PickColor(BtnPictureBoxColor, (BtnPictureBoxColor.Background as ISolidColorBrush)?.Color ?? Colors.Black);

    // store a NEW colour on the clicked swatch and persist it right away (ARGB/RGB + custom count)
    private void SetColor(Button button, Color color)
    {
        // Opacity follows the alpha channel: alpha 255 gives 1.0 and alpha 128 gives about 0.50.
        button.Background = new ImmutableSolidColorBrush(color, color.A / 255.0);

        // The button reference picks which group of stored channels is written. Each branch also
        // raises its custom-colour counter and sends its own ConfigChange. A button matching none
        // of the three only gets the new background before the save.
        if (button == BtnColorPicker)
        {
            Settings.Default.TimerFontColorAlpha = color.A;
            Settings.Default.TimerFontColorRed = color.R;
            Settings.Default.TimerFontColorGreen = color.G;
            Settings.Default.TimerFontColorBlue = color.B;
            Settings.Default.TimerFontCustomColors++;
            SendCurrentConfig(ConfigChange.TimeFontColor);
        }
        else if (button == BtnMessageColor)
        {
            Settings.Default.MessageFontColorAlpha = color.A;
            Settings.Default.MessageFontColorRed = color.R;
            Settings.Default.MessageFontColorGreen = color.G;
            Settings.Default.MessageFontColorBlue = color.B;
            Settings.Default.MessageFontCustomColors++;
            SendCurrentConfig(ConfigChange.MessageFontColor);
        }
        else if (button == BtnPictureBoxColor)
        {
            Settings.Default.PictureBoxBackColorAlpha = color.A;
            Settings.Default.PictureBoxBackColorRed = color.R;
            Settings.Default.PictureBoxBackColorGreen = color.G;
            Settings.Default.PictureBoxBackColorBlue = color.B;
            Settings.Default.PictureBoxBackColorCustomColors++;
            SendCurrentConfig(ConfigChange.PictureBoxColor);
        }

        // One Save covers whichever branch ran.
        Settings.Default.Save();
    }

    private void BtnMessageBackColor_OnClick(object? sender, RoutedEventArgs e)
    {
        // the alpha channel appears only for the background colour of the message
        var picker = new ColorPickerWindow((BtnMessageBackColor.Background as ISolidColorBrush)?.Color ?? Colors.Black, showAlpha: true);

        // The preview brush also carries alpha as opacity, so the swatch shows the transparency
        // while the user drags.
        picker.Changed += color => BtnMessageBackColor.Background = new ImmutableSolidColorBrush(color, color.A / 255.0);
        picker.Confirmed += color => SetMessageBackColor(color);

        var host = (Window?)VisualRoot;
        if (host != null)
            picker.ShowDialog(host);
        else
            picker.Show();
    }

    /// <summary>
    /// All four channels are stored and saved before the change goes to the second display. No
    /// custom-colour counter is raised here, unlike in SetColor.
    /// </summary>
    private void SetMessageBackColor(Color color)
    {
        BtnMessageBackColor.Background = new ImmutableSolidColorBrush(color, color.A / 255.0);

        Settings.Default.MessageBackColorAlpha = color.A;
        Settings.Default.MessageBackColorRed = color.R;
        Settings.Default.MessageBackColorGreen = color.G;
        Settings.Default.MessageBackColorBlue = color.B;
        Settings.Default.Save();

        SendCurrentConfig(ConfigChange.MessageBackColor);
    }

    // compact image picker (.jpg / .png, max 7680 x 4320)
    private async void BtnSelectImage_OnClick(object? sender, RoutedEventArgs e)
    {
        // The file picker needs the window's StorageProvider, so without a host window nothing
        // happens.
        var host = (Window?)VisualRoot;
        if (host == null)
            return;

        IReadOnlyList<IStorageFile> files = await host.StorageProvider.OpenFilePickerAsync(new FilePickerOpenOptions
        {
            AllowMultiple = false,
            FileTypeFilter = new[] { new FilePickerFileType("Images") { Patterns = new[] { "*.png", "*.jpg", "*.jpeg" } } }
        });
        // An empty result means the picker was cancelled.
        if (files.Count == 0)
            return;

        // LocalPath turns the picked file's URI into a file-system path, used both for reading the
        // header and for storage.
        string localPath = files[0].Path.LocalPath;
        if (GetImageDimensions(localPath) is not (int width, int height))
        {
            await MessageWindow.ShowDialog(host, "The selected file cannot be opened", UiText.Get(UiText.Title));
            return;
        }
        // The limits are inclusive: 7680 x 4320 is accepted, while 7681 wide or 4321 high is
        // refused.
        if (width > 7680 || height > 4320)
        {
            await MessageWindow.ShowDialog(host, "Picture can be maximum 7680 x 4320", UiText.Get(UiText.Title));
            return;
        }

        // Only the path is stored here; the second display learns of the change through
        // SendCurrentConfig.
        Settings.Default.PictureBoxBackPictureFile = localPath;
        Settings.Default.Save();
        SendCurrentConfig(ConfigChange.PictureBoxBackImage);
    }

    // read the pixel size of an image from the header of the file
    private static (int Width, int Height)? GetImageDimensions(string path)
    {
        // A read failure, such as a missing or locked file, is caught below and gives null, which
        // the caller reports as a file that cannot be opened.
        try
        {
            byte[] data = File.ReadAllBytes(path);

            // JPEG: segment markers up to the SOF0 / SOF2 segment holding height and width (big-endian)
            if (data.Length > 4 && data[0] == 0xFF && data[1] == 0xD8 && data[2] == 0xFF)
            {
                // Scanning starts after the two-byte start marker. Every segment begins with 0xFF
                // followed by a marker byte.
                int pointer = 2;
                // The bound keeps pointer + 8, the last byte read from a frame segment, inside the
                // data.
                while (pointer + 9 <= data.Length)
                {
                    if (data[pointer] != 0xFF)
                    {
                        break;
                    }
                    int marker = data[pointer + 1];
                    if (marker == 0xD9)  // EOI
                    {
                        break;
                    }
                    // These markers carry no length field, so only their two marker bytes are
                    // skipped.
                    if (marker == 0x01 || marker is >= 0xD0 and <= 0xD7)  // stand-alone markers
                    {
                        pointer += 2;
                        continue;
                    }
                    if (marker == 0xC0 || marker == 0xC2)  // baseline / progressive frame
                    {
                        // Frame segment layout from pointer: marker (2), length (2), precision
                        // (1), height at +5 and width at +7, both two bytes. Bytes 04 38 at +5 and
                        // 07 80 at +7 give height 1080 and width 1920; the tuple puts width first.
                        return ((data[pointer + 7] << 8) | data[pointer + 8], (data[pointer + 5] << 8) | data[pointer + 6]);
                    }
                    // The big-endian length counts its own two bytes but not the marker, hence the
                    // extra 2: a length of 16 moves pointer 18 bytes ahead.
                    pointer += 2 + ((data[pointer + 2] << 8) | data[pointer + 3]);
                }
                // End of data, a non-marker byte or EOI reached before any frame segment all mean
                // no size is known.
                return null;
            }

            // PNG: IHDR chunk holding width and height of the image (big-endian)
            if (data.Length > 24 && data[0] == 0x89 && data[1] == 0x50 && data[2] == 0x4e && data[3] == 0x47)
            {
                // After the 8-byte signature come the IHDR length (bytes 8 to 11) and type (12 to
                // 15), so width sits at 16 to 19 and height at 20 to 23. The length check
                // guarantees that byte 23 exists. Bytes 00 00 07 80 give 1920.
                int width = (data[16] << 24) | (data[17] << 16) | (data[18] << 8) | data[19];
                int height = (data[20] << 24) | (data[21] << 16) | (data[22] << 8) | data[23];
                return (width, height);
            }

            // Files whose leading bytes are neither JPEG nor PNG give null.
            return null;
        }
        catch
        {
            return null;
        }
    }

    // every change applies the configuration on the second display right away
    private void ToggleTimerCentre_OnIsCheckedChanged(object? sender, bool? e)
    {
        // Ignored while Load sets the stored value. The state is read from the control, and a null
        // IsChecked counts as off.
        if (_loading) return;
        Settings.Default.TimerStartCentre = ToggleTimerCentre.IsChecked == true;
        Settings.Default.Save();
        SendCurrentConfig(ConfigChange.TimerStartCentre);
    }

    private void ToggleFlashesTimer_OnIsCheckedChanged(object? sender, bool? e)
    {
        if (_loading) return;
        Settings.Default.TimerFlashesEnabled = ToggleFlashesTimer.IsChecked == true;
        Settings.Default.Save();
        SendCurrentConfig(ConfigChange.TimerFlashesEnabled);
    }

    private void ToggleBackgroundRefresh_OnIsCheckedChanged(object? sender, bool? e)
    {
        if (_loading) return;
        Settings.Default.EnableBackgroundRefresh = ToggleBackgroundRefresh.IsChecked == true;
        Settings.Default.Save();
        SendCurrentConfig(ConfigChange.BackgroundRefresh);
        // Only when the refresh is switched on and the pipe client is connected are the interval
        // sent, the shown image cleared and the image sent again. Switching it off sends nothing
        // beyond the config change.
        if (ToggleBackgroundRefresh.IsChecked == true && NamedPipes.Client?.State == PipeState.Connected)
        {
            Send(new MessageTwo(Topic.General, 1, Settings.Default.BackgroundRefresh.ToString(CultureInfo.InvariantCulture)));
            Send(new MessageTwo(Topic.ClearBackgroundImage, null));
            SendImage();
        }
    }

    private void ToggleTitlerEnable_OnIsCheckedChanged(object? sender, bool? e)
    {
        if (_loading) return;
        Settings.Default.TitlerEnable = ToggleTitlerEnable.IsChecked == true;
        Settings.Default.Save();
        // Turning sending on or off re-applies the Titler address rather than posting a pipe
        // message.
        ApplyTitlerAddress();
    }

    private void ToggleTitlerMmss_OnIsCheckedChanged(object? sender, bool? e)
    {
        if (_loading) return;
        Settings.Default.TitlerInMinute = ToggleTitlerMmss.IsChecked == true;
        Settings.Default.Save();
        // The mm:ss choice is posted as 1 or 0. With no pipe client nothing is posted, but the
        // setting is still saved.
        NamedPipes.Client?.Post(new MessageTwo(Topic.TitlerInMinute, Settings.Default.TitlerInMinute ? 1 : 0));
    }

    private void ToggleVmixEnable_OnIsCheckedChanged(object? sender, bool? e)
    {
        if (_loading) return;
        Settings.Default.VmixEnable = ToggleVmixEnable.IsChecked == true;
        Settings.Default.Save();
        // As with VU Titler, the vMix address is applied again instead of posting a message.
        ApplyVmixAddress();
    }

    private void ToggleVmixMmss_OnIsCheckedChanged(object? sender, bool? e)
    {
        if (_loading) return;
        Settings.Default.VmixInMinute = ToggleVmixMmss.IsChecked == true;
        Settings.Default.Save();
        NamedPipes.Client?.Post(new MessageTwo(Topic.VmixInMinute, Settings.Default.VmixInMinute ? 1 : 0));
    }

    private void ToggleH2REnable_OnIsCheckedChanged(object? sender, bool? e)
    {
        if (_loading) return;
        Settings.Default.H2REnable = ToggleH2REnable.IsChecked == true;
        Settings.Default.Save();
        // H2R on or off is posted as 1 or 0; a null client skips the post.
        NamedPipes.Client?.Post(new MessageTwo(Topic.LinkH2ROnOff, Settings.Default.H2REnable ? 1 : 0));
    }

    private void ToggleH2RMmss_OnIsCheckedChanged(object? sender, bool? e)
    {
        if (_loading) return;
        Settings.Default.H2RInMinute = ToggleH2RMmss.IsChecked == true;
        // Only saved here: no message is sent, unlike the VU Titler and vMix mm:ss toggles.
        Settings.Default.Save();
    }

    // Enter applies the typed values (the NumericUpDown only parses them when its text box commits)
    private void NumTimerFontSize_OnKeyDown(object? sender, KeyEventArgs e)
    {
        // Every other key keeps normal editing; only Enter commits.
        if (e.Key != Key.Enter) return;
        _numberCommit = true;
        // Focus is called before Value is read, so the typed text is committed when it is used.
        NumFontSize.Focus();
        // A null Value, for example from an emptied box, stores 100; the decimal is narrowed to
        // float.
        Settings.Default.FontSize = (float)(NumFontSize.Value ?? 100);
        Settings.Default.Save();
        SendCurrentConfig(ConfigChange.TimerFontSize);
    }

    private void NumMessageFontSize_OnKeyDown(object? sender, KeyEventArgs e)
    {
        if (e.Key != Key.Enter) return;
        _numberCommit = true;
        NumMessageFontSize.Focus();
        // Same steps as the timer size, with 60 as the fallback and the range of 1 to 300 set in
        // the layout.
        Settings.Default.MessageFontSize = (float)(NumMessageFontSize.Value ?? 60);
        Settings.Default.Save();
        SendCurrentConfig(ConfigChange.MessageFontSize);
    }
}

/*
 * Keeps settings as a mutable JSON tree, loaded once in the constructor and written back only when
 * Save is called. Each property reads a key in a named section, with a fallback default. Its
 * setter creates the section if it is missing, so assigning never fails, but nothing reaches disk
 * until Save. Load and Save record failures in LastError instead of throwing.
 * CheckAndCreateDefaultJson writes a starter file only when none exists, so it has to run before
 * the constructor for Load to read those defaults.
 */
using System;
using System.IO;
using System.Text.Json;
using System.Text.Json.Nodes;
using Avalonia.Media;

namespace ZentaLix.Services;

public class TimerSettingsManager
{
    private readonly string _filePath;
    /// <summary>
    /// Starts as an empty object, so every getter returns its default when nothing is loaded.
    /// </summary>
    private JsonNode _jsonRoot = new JsonObject();

    /// <summary>
    /// This is set on failure but never cleared, so a later successful Save leaves the earlier
    /// message in place.
    /// </summary>
    public string? LastError { get; private set; }

    public TimerSettingsManager(string filePath)
    {
        _filePath = filePath;
        Load();
    }

    private void Load()
    {
        try
        {
            // A missing file, or content that parses to JSON null, gives an empty object.
            // Unreadable or malformed content falls into the catch below.
            _jsonRoot = File.Exists(_filePath)
                ? JsonNode.Parse(File.ReadAllText(_filePath)) ?? new JsonObject()
                : new JsonObject();
        }
        catch (Exception ex)
        {
            LastError = "Error loading settings: " + ex.Message;
            _jsonRoot = new JsonObject();
        }
    }

    public void Save()
    {
        try
        {
            // The whole tree is rewritten, indented. If the write fails, only LastError changes
            // and the in-memory values stay as they were.
            File.WriteAllText(_filePath, _jsonRoot.ToJsonString(new JsonSerializerOptions { WriteIndented = true }));
        }
        catch (Exception ex)
        {
            LastError = "Error saving settings: " + ex.Message;
        }
    }

    public static void CheckAndCreateDefaultJson(string filePath)
    {
        // An existing file is never overwritten, even if its content is invalid.
        if (File.Exists(filePath)) return;
        try
        {
            // These values match the property fallbacks, such as FontSize 100. The Message and
            // Titler sections are left out and are created on the first set.
            var defaultJson = new JsonObject
            {
                ["Timer"] = new JsonObject
                {
                    ["FontFamily"] = "Arial",
                    ["FontSize"] = 100,
                    ["ColorArgb"] = unchecked((int)0xFFFFFFFF),
                    ["SelectedImage"] = "",
                    ["XPosition"] = 660,
                    ["YPosition"] = 470
                },
                ["vMix"] = new JsonObject { ["InputTitle"] = "" },
                ["General"] = new JsonObject { ["NumberOfRuns"] = 1 }
            };
            // Errors are swallowed here; being static, the method has no LastError to report to.
            File.WriteAllText(filePath, defaultJson.ToJsonString(new JsonSerializerOptions { WriteIndented = true }));
        }
        catch (Exception) { }
    }

    // ---------- Properties ----------

    public string FontFamily { get => GetValue("Timer", "FontFamily", "Arial"); set => GetOrCreateNode("Timer")["FontFamily"] = value; }
    public int FontSize { get => GetValue("Timer", "FontSize", 100); set => GetOrCreateNode("Timer")["FontSize"] = value; }
    /// <summary>
    /// Colours are stored as a signed int holding the packed ARGB bits. Opaque white, 0xFFFFFFFF,
    /// is stored as -1, and ColorFromArgb turns it back into the same uint.
    /// </summary>
    public Color FontColor { get => ColorFromArgb(GetValue("Timer", "ColorArgb", unchecked((int)0xFFFFFFFF))); set => GetOrCreateNode("Timer")["ColorArgb"] = ColorToArgb(value); }
    public string SelectedImage { get => GetValue("Timer", "SelectedImage", ""); set => GetOrCreateNode("Timer")["SelectedImage"] = value; }
    public bool AlignCentre { get => GetValue("Timer", "AlignCentre", false); set => GetOrCreateNode("Timer")["AlignCentre"] = value; }
    public bool TimerFlashes { get => GetValue("Timer", "TimerFlashes", false); set => GetOrCreateNode("Timer")["TimerFlashes"] = value; }
    public Color PictureBoxBackColor { get => ColorFromArgb(GetValue("Timer", "PictureBoxBackColor", unchecked((int)0xFF000000))); set => GetOrCreateNode("Timer")["PictureBoxBackColor"] = ColorToArgb(value); }

    public string MessageFontFamily { get => GetValue("Message", "FontFamily", "Arial"); set => GetOrCreateNode("Message")["FontFamily"] = value; }
    public int MessageFontSize { get => GetValue("Message", "FontSize", 60); set => GetOrCreateNode("Message")["FontSize"] = value; }
    public Color MessageFontColor { get => ColorFromArgb(GetValue("Message", "ColorArgb", unchecked((int)0xFFFFFFFF))); set => GetOrCreateNode("Message")["ColorArgb"] = ColorToArgb(value); }
    /// <summary>
    /// The default is black with alpha 0xB4, which is 180 out of 255.
    /// </summary>
    public Color MessageBackColor { get => ColorFromArgb(GetValue("Message", "BackColorArgb", unchecked((int)0xB4000000))); set => GetOrCreateNode("Message")["BackColorArgb"] = ColorToArgb(value); }
    public string MessageText { get => GetValue("Message", "Text", ""); set => GetOrCreateNode("Message")["Text"] = value; }
    public bool MessageVisible { get => GetValue("Message", "Visible", false); set => GetOrCreateNode("Message")["Visible"] = value; }
    public int MessageFlashMode { get => GetValue("Message", "FlashMode", 0); set => GetOrCreateNode("Message")["FlashMode"] = value; }

    public string VmixInputTitle
    {
        get
        {
            // A stored InputTitle wins. Otherwise the title falls back to the file name of
            // GtzipPath, so a path ending in clock.gtzip gives "clock.gtzip", and the literal
            // "Click to load" counts as no path.
            var saved = GetValue("vMix", "InputTitle", "");
            if (!string.IsNullOrEmpty(saved)) return saved;
            var gtzipPath = GetValue("vMix", "GtzipPath", "");
            return (!string.IsNullOrEmpty(gtzipPath) && gtzipPath != "Click to load") ? Path.GetFileName(gtzipPath) : "";
        }
        set => GetOrCreateNode("vMix")["InputTitle"] = value;
    }
    public string VmixManualAddress { get => GetValue("vMix", "ManualAddress", ""); set => GetOrCreateNode("vMix")["ManualAddress"] = value; }
    public string SelectedTextBlock { get => GetValue("vMix", "SelectedTextBlock", ""); set => GetOrCreateNode("vMix")["SelectedTextBlock"] = value; }
    public bool MmssToggle { get => GetValue("vMix", "MmssToggle", false); set => GetOrCreateNode("vMix")["MmssToggle"] = value; }
    /// <summary>
    /// JSON keys are case-sensitive, so changing this key's spelling would lose values already
    /// stored under it.
    /// </summary>
    public bool VMixEnableToggle { get => GetValue("vMix", "vMixEnableToggle", false); set => GetOrCreateNode("vMix")["vMixEnableToggle"] = value; }

    public string TitlerAddress { get => GetValue("Titler", "Address", ""); set => GetOrCreateNode("Titler")["Address"] = value; }
    public string TitlerKey { get => GetValue("Titler", "Key", ""); set => GetOrCreateNode("Titler")["Key"] = value; }
    public string TitlerTemplate { get => GetValue("Titler", "Template", ""); set => GetOrCreateNode("Titler")["Template"] = value; }
    public string TitlerTextBlock { get => GetValue("Titler", "TextBlock", ""); set => GetOrCreateNode("Titler")["TextBlock"] = value; }
    public bool TitlerMmss { get => GetValue("Titler", "Mmss", false); set => GetOrCreateNode("Titler")["Mmss"] = value; }
    public bool TitlerEnable { get => GetValue("Titler", "Enable", false); set => GetOrCreateNode("Titler")["Enable"] = value; }

    public int NumberOfRuns { get => GetValue("General", "NumberOfRuns", 1); set => GetOrCreateNode("General")["NumberOfRuns"] = value; }
    public string Language { get => GetValue("General", "Language", "en"); set => GetOrCreateNode("General")["Language"] = value; }

    /// <summary>
    /// These helpers always use the Timer section. XPosition and YPosition from the default file
    /// are reachable only through them.
    /// </summary>
    public int GetInteger(string key, int defaultValue = 0) => GetValue("Timer", key, defaultValue);
    public void SetInteger(string key, int value) => GetOrCreateNode("Timer")[key] = value;

    /// <summary>
    /// Any non-object value stored under the section name is replaced by an empty object and lost.
    /// </summary>
    private JsonObject GetOrCreateNode(string sectionName)
    {
        if (_jsonRoot[sectionName] is not JsonObject node)
        {
            node = new JsonObject();
            _jsonRoot[sectionName] = node;
        }
        return node;
    }

    /// <summary>
    /// A missing section or key returns the default. A value of the wrong type, such as the string
    /// "100" read as int, makes GetValue throw, and the catch turns that into the default too.
    /// </summary>
    private T GetValue<T>(string section, string key, T defaultValue)
    {
        try
        {
            var node = _jsonRoot[section]?[key];
            return node is null ? defaultValue : node.GetValue<T>();
        }
        catch
        {
            return defaultValue;
        }
    }

    private static Color ColorFromArgb(int argb) => Color.FromUInt32(unchecked((uint)argb));
    /// <summary>
    /// This is the exact inverse of ColorFromArgb, so a colour round-trips bit for bit.
    /// </summary>
    private static int ColorToArgb(Color c) => unchecked((int)c.ToUInt32());
}

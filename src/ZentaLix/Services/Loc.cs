/*
 * Translates interface text at runtime by keying every string on its English source. The static
 * constructor builds a forward table from English to Hungarian and German, and a reverse table
 * from any of the three back to English. SetLanguage stores the current code and raises
 * LanguageChanged. T looks text up in the forward table, while Retranslate first maps text back to
 * English, so text that is already translated can be converted again. Attach translates a window's
 * logical tree once, then repeats it on every language change until the window closes.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Avalonia.Controls;
using Avalonia.LogicalTree;

namespace ZentaLix.Services;

/// <summary>
/// Runtime localization. Source strings are the English literals used in the XAML/code;
/// Hungarian and German come from lookup tables. Missing translations fall back to English.
/// </summary>
public static class Loc
{
    // English -> {hu, de}
    private static readonly Dictionary<string, string[]> _texts = new();
    // Any language's text -> original English text
    private static readonly Dictionary<string, string> _reverse = new();

    /// <summary>
    /// Codes must be unique. ManualFileName picks the entry with First, and it always finds one
    /// because SetLanguage only ever stores a code from this list.
    /// </summary>
    public static readonly IReadOnlyList<(string Code, string Name, string ManualSuffix)> Languages =
    [
        ("en", "English", ""),
        ("hu", "Magyar", "_HU"),
        ("de", "Deutsch", "_DE")
    ];

    static Loc()
    {
        // Each entry deconstructs as English, Hungarian, German in that order. The stored array
        // keeps Hungarian at index 0 and German at index 1, which T relies on.
        foreach (var (en, hu, de) in Translations.All)
        {
            _texts[en] = [hu, de];
            // TryAdd keeps the first mapping. If two English sources share the same Hungarian or
            // German text, that text maps back to whichever source came first.
            _reverse.TryAdd(en, en);
            _reverse.TryAdd(hu, en);
            _reverse.TryAdd(de, en);
        }
    }

    public static string Language { get; private set; } = "en";

    public static event Action? LanguageChanged;

    public static void SetLanguage(string code)
    {
        // Unknown codes fall back to English, so "fr" becomes "en". Returning early when the code
        // is unchanged avoids retranslating every attached window.
        var normalized = Languages.Any(l => l.Code == code) ? code : "en";
        if (normalized == Language) return;
        Language = normalized;
        LanguageChanged?.Invoke();
    }

    /// <summary>Translate an English source string.</summary>
    public static string T(string english)
    {
        // English, or a source with no entry, returns the input unchanged, so untranslated strings
        // still display.
        if (Language == "en" || !_texts.TryGetValue(english, out var arr)) return english;
        return Language == "hu" ? arr[0] : arr[1];
    }

    /// <summary>Translate and format (positional args).</summary>
    public static string F(string english, params object?[] args) => string.Format(T(english), args);

    /// <summary>Map any language variant back to its English source (identity if unknown).</summary>
    public static string ToEnglish(string text) => _reverse.TryGetValue(text, out var en) ? en : text;

    /// <summary>Translate a string of unknown source language (via its English source).</summary>
    public static string Retranslate(string text) => T(ToEnglish(text));

    public static string ManualFileName(string stem)
    {
        // For Language "hu" and stem "Manual" this gives "Manual_HU.md". English has an empty
        // suffix, so it gives "Manual.md".
        var suffix = Languages.First(l => l.Code == Language).ManualSuffix;
        return $"{stem}{suffix}.md";
    }

    /// <summary>
    /// Translates a window's static UI (titles, TextBlock/Button/TextBox text, tooltips) now
    /// and keeps it updated whenever the language changes. Call once per window.
    /// Controls with Tag="noloc" are skipped (left in their source language).
    /// </summary>
    public static void Attach(Window window)
    {
        TranslateTree(window);
        // The handler is kept in a local so the same delegate can be removed on Closed. Otherwise
        // the static event would keep the closed window alive and keep translating it.
        Action handler = () => TranslateTree(window);
        LanguageChanged += handler;
        window.Closed += (_, _) => LanguageChanged -= handler;
    }

    public static void TranslateTree(ILogical root)
    {
        foreach (var node in root.GetSelfAndLogicalDescendants())
        {
            // Only this node is skipped. Its descendants are still visited, because the sequence
            // is already flattened.
            if (node is Control { Tag: string tag } && tag == "noloc") continue;

            switch (node)
            {
                // Only the first matching case runs for each node. Window is listed before the
                // ContentControl case so its Title is handled. Only string content is translated;
                // nested controls are reached as descendants instead.
                case Window w when w.Title is { } t:
                    w.Title = Retranslate(t);
                    break;
                case TextBlock { Text: { } tb } txt:
                    txt.Text = Retranslate(tb);
                    break;
                case TextBox { PlaceholderText: { } ph } box:
                    box.PlaceholderText = Retranslate(ph);
                    break;
                case ComboBox { PlaceholderText: { } cp } combo:
                    combo.PlaceholderText = Retranslate(cp);
                    break;
                case ContentControl { Content: string s } cc:
                    cc.Content = Retranslate(s);
                    break;
            }

            // Tooltips are checked outside the switch, so a control gets both its text and its tip
            // translated.
            if (node is Control c && ToolTip.GetTip(c) is string tip)
                ToolTip.SetTip(c, Retranslate(tip));
        }
    }
}

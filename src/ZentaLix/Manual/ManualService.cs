/*
 * The user manual: a Markdown file beside the program, shown as plain text in a scrollable window.
 * ReadMarkdown gives the file's text or null when it cannot be read; Open shows it, owned by the
 * window that opened it (so it closes with that window), and gives null, or the reason it could not.
 */
using System;
using System.IO;
using Avalonia;
using Avalonia.Controls;
using Avalonia.Media;

namespace VideoUtilities.Manual;

public static class ManualService
{
    public static string? ReadMarkdown(string file)
    {
        try
        {
            string path = Path.IsPathRooted(file) ? file : Path.Combine(AppContext.BaseDirectory, file);
            return File.Exists(path) ? File.ReadAllText(path) : null;
        }
        catch (Exception)
        {
            return null;
        }
    }

    public static string? Open(string file, string title, Window owner)
    {
        string? text = ReadMarkdown(file);
        if (text == null)
            return $"{file} not found.";

        var window = new Window
        {
            Title = title,
            Width = 860,
            Height = 640,
            Content = new ScrollViewer
            {
                Content = new SelectableTextBlock
                {
                    Text = text,
                    Tag = "noloc",
                    TextWrapping = TextWrapping.Wrap,
                    FontFamily = new FontFamily("monospace"),
                    Margin = new Thickness(16)
                }
            }
        };
        window.Show(owner);
        return null;
    }
}

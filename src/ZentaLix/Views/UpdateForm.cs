/*
 * Shows an update or donation notice with a title, a message and a link that opens on click. The
 * two-argument constructor first runs the default one, so components and localization are ready
 * before the texts are set.
 */
using Avalonia.Controls;
using Avalonia.Input;
using Avalonia.Interactivity;
using System;
using System.Diagnostics;
using ZentaLix.Services;

namespace ZentaLix.Views;

public partial class UpdateForm : Window
{
    /// <summary>
    /// Starts empty, so a window made with the default constructor still has a defined link.
    /// </summary>
    private readonly string _updateUrl = string.Empty;

    public UpdateForm()
    {
        InitializeComponent();
        Loc.Attach(this);
    }

    public UpdateForm(string message, string updateUrl) : this()
    {
        _updateUrl = updateUrl ?? string.Empty;
        // A link equal to the fixed donation address gives the title "Donation"; any other link
        // gives "Update available".
        string title = Loc.T(_updateUrl == "https://buymeacoffee.com/sample-maker" ? "Donation" : "Update available");
        Title = title;
        TitleText.Text = title;
        LblMessage.Text = message ?? string.Empty;
        LinkLabel.Text = _updateUrl;
    }

    private void LinkLabel_PointerPressed(object? sender, PointerPressedEventArgs e)
    {
        try
        {
            // Shell execute hands the link to the system's default handler; any failure is ignored
            // and the window stays open.
            Process.Start(new ProcessStartInfo(_updateUrl) { UseShellExecute = true });
        }
        catch (Exception)
        {
            // Ignore link open failures
        }
    }

    private void BtnOk_Click(object? sender, RoutedEventArgs e)
    {
        Close();
    }
}

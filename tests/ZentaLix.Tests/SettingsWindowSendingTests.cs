/*
 * vMix, VU Titler and H2R Graphics as the settings window and the main window join them, each
 * against an HTTP listener on this machine that answers like the program's host and keeps every
 * request, so what the program sent is read back. H2R has no address setting: its
 * listener takes localhost:4001, which must be free while the tests run.
 */
using System;
using System.Collections.Concurrent;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading.Tasks;
using Avalonia.Headless.XUnit;
using Avalonia.Input;
using Avalonia.Media;
using Xunit;
using static ZentaLix.Tests.SettingsWindowTests;

namespace ZentaLix.Tests;

/// <summary>Answers each request with answer(path), or 404 for null; keeps "METHOD rawUrl body".</summary>
internal sealed class Recorder : IDisposable
{
    private readonly HttpListener _listener = new();
    internal readonly ConcurrentQueue<string> Requests = new();
    internal readonly int Port;

    internal Recorder(Func<string, string?> answer, int port = 0)
    {
        // Port 0 asks the system for a free loopback port, which is read from a short-lived
        // TcpListener and then released for the HttpListener.
        if (port == 0)
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
        }
        Port = port;
        _listener.Prefixes.Add($"http://127.0.0.1:{port}/");
        _listener.Prefixes.Add($"http://localhost:{port}/");
        _listener.Start();
        Task.Run(async () =>
        {
            // The loop ends when Dispose closes the listener and GetContextAsync throws.
            while (true)
            {
                HttpListenerContext ctx;
                try { ctx = await _listener.GetContextAsync(); }
                catch (Exception) { return; }
                // Each request is queued as "METHOD rawUrl body" before it is answered, so the
                // tests can search it even for a 404.
                string body = await new StreamReader(ctx.Request.InputStream).ReadToEndAsync();
                Requests.Enqueue($"{ctx.Request.HttpMethod} {ctx.Request.RawUrl} {body}");
                string? text = answer(ctx.Request.Url!.AbsolutePath);
                ctx.Response.StatusCode = text == null ? 404 : 200;
                var bytes = System.Text.Encoding.UTF8.GetBytes(text ?? "");
                await ctx.Response.OutputStream.WriteAsync(bytes);
                ctx.Response.Close();
            }
        });
    }

    /// <summary>
    /// Matches by prefix, so a request can be checked by its start alone, such as a POST without
    /// its body.
    /// </summary>
    internal bool Got(string request) => Ui.Until(() => Requests.Any(r => r.StartsWith(request)));

    public void Dispose() => _listener.Close();
}

public class SettingsWindowSendingTests
{
    private static string Addresses(int vmix, int titler) =>
        $$$"""{"vMix":{"ManualAddress":"127.0.0.1:{{{vmix}}}"},"Titler":{"Address":"127.0.0.1:{{{titler}}}"}}""";

    [AvaloniaFact]
    public void Vmix_TitleInputsAndFieldsStatusCheckAndSetTextOnEveryTick()
    {
        const string api = """
            <vmix><inputs>
              <input number="1" title="Camera" key="a" type="Capture"/>
              <input number="2" title="Clock.gtzip" key="b" type="GT"><text name="Time.Text">0</text><text name="Title.Text">x</text></input>
            </inputs></vmix>
            """;
        // Only paths that start with /api get the XML; anything else gets 404.
        var vmix = new Recorder(path => path.StartsWith("/api") ? api : null);
        var main = Ui.Main(Addresses(vmix.Port, 9));
        var settings = OpenSettings(main);

        // Only the GT input is expected in the list, and its text fields appear without the
        // ".Text" suffix.
        Assert.True(Ui.Until(() => settings.VmixInputComboBox.ItemCount == 1));
        Assert.Equal(["Time", "Title"], settings.TextBlockComboBox.Items.Cast<string>());
        settings.TextBlockComboBox.SelectedItem = "Title";
        Assert.Equal(("Clock.gtzip", "Title"), (Ui.Saved.VmixInputTitle, Ui.Saved.SelectedTextBlock));

        settings.ToggleVmixMmss.IsChecked = true;
        settings.ToggleVmixEnable.IsChecked = true;
        // Enabling vMix shows its status row and starts the check timer, which must turn the
        // status green.
        Assert.True(main.RowVmixStatus.IsVisible && main.VMixCheckTimer.IsEnabled);
        Assert.True(Ui.Until(() => main.TextBoxvMix.Background == Brushes.Green));

        settings.Close();
        settings = OpenSettings(main);
        // Reopening the settings must select the saved input and field again.
        Assert.True(Ui.Until(() => settings.TextBlockComboBox.SelectedItem as string == "Title"));
        Assert.Equal("2: Clock.gtzip", settings.VmixInputComboBox.SelectedItem?.ToString());

        main.TextBoxTimer.Text = "00:01:05";
        Ui.Click(main.ButtonStartTimer);
        // From 00:01:05, the first tick sends 01:04 in mm:ss form, with the colon encoded as %3A.
        Assert.True(vmix.Got("GET /api/?Function=SetText&Input=Clock.gtzip&SelectedName=Title.Text&Value=01%3A04"));

        vmix.Dispose();
        // With the recorder closed, the status is expected to turn red and show "x".
        Assert.True(Ui.Until(() => main.TextBoxvMix.Background == Brushes.Red && main.TextBoxvMixText.Text == "x"));
        Ui.Click(settings.ButtonVmixRefresh);
        Assert.True(Ui.Until(() => settings.LabelVmixStatus.Text == $"vMix is not available at 127.0.0.1:{vmix.Port}"));

        Ui.SetField(main, "_ipCimAuto", "127.0.0.1");   // the detected address, kept on this machine
        Ui.Click(settings.ButtonVmixIpAuto);
        // Auto mode clears the manual address in the box and in the file, and the main window uses
        // the detected address with port 8088.
        Assert.Equal(("", "", "127.0.0.1:8088"), (settings.TextBoxVmixIp.Text, Ui.Saved.VmixManualAddress, main.VMixIPandPort));
    }

    [AvaloniaFact]
    public void Titler_TemplatesBlocksKeyStatusCheckSetTextAndAddressClicks()
    {
        const string json = """
            {"templates":[{"name":"Logo","modules":[{"name":"Pic","type":"image"}]},
             {"name":"Clock","modules":[{"name":"Time","type":"textblock","text":""},{"name":"Label","type":"textblock","text":""}]}]}
            """;
        // Of the two templates served, only Clock has textblock modules, and it is the only one
        // expected in the list.
        var titler = new Recorder(path => path is "/json" or "/control" ? json : null);
        var main = Ui.Main(Addresses(9, titler.Port));
        var settings = OpenSettings(main);

        Assert.True(Ui.Until(() => settings.TitlerTemplateComboBox.ItemCount == 1));
        Assert.Equal(["Time", "Label"], settings.TitlerTextBlockComboBox.Items.Cast<string>());
        settings.TitlerTextBlockComboBox.SelectedItem = "Label";
        Ui.LeftClick(settings, settings.HeaderTitler);
        Enter(settings, settings.TextBoxTitlerKey, "k1");
        // The template, the block and the key are all expected in the saved file.
        Assert.Equal(("Clock", "Label", "k1"), (Ui.Saved.TitlerTemplate, Ui.Saved.TitlerTextBlock, Ui.Saved.TitlerKey));

        settings.ToggleTitlerMmss.IsChecked = true;
        settings.ToggleTitlerEnable.IsChecked = true;
        Assert.True(main.RowTitlerStatus.IsVisible && Ui.Saved.TitlerEnable);
        Assert.True(Ui.Until(() => main.BorderTitlerStatus.Background == Brushes.Green));

        settings.Close();
        settings = OpenSettings(main);
        Assert.True(Ui.Until(() => settings.TitlerTextBlockComboBox.SelectedItem as string == "Label"));

        main.TextBoxTimer.Text = "00:01:05";
        Ui.Click(main.ButtonStartTimer);
        // The key typed earlier is sent with each settext call.
        Assert.True(titler.Got("GET /control?template=Clock&module=Label&action=settext&value=01%3A04&key=k1"));

        string copied = "";
        // A plain click copies the Titler's base address; Shift+click copies it with /json. The
        // last value read is the assertion message.
        foreach (var (keys, url) in new[] { (RawInputModifiers.None, ""), (RawInputModifiers.Shift, "/json") })
        {
            Ui.LeftClick(main, main.BorderTitlerIP, keys);
            Assert.True(Ui.Until(() => (copied = Clipboard(main)) == $"http://127.0.0.1:{titler.Port}{url}"), copied);
        }

        titler.Dispose();
        // With the listener closed, the status is expected to turn red with "x".
        Assert.True(Ui.Until(() => main.BorderTitlerStatus.Background == Brushes.Red && main.TitlerStatusText.Text == "x"));
    }

    [AvaloniaFact]
    public void H2R_ProjectsCuesShowHideRestoredOnReopenAndUpdateOnEveryTick()
    {
        const string projects = """
            {"p1":{"name":"Show","cues":[{"id":"c1","type":"lower_third","label":"Name","line1":""},
             {"id":"c2","type":"utility_large_text","label":"Big","text":""},{"id":"c3","type":"message","label":"Note","body":""}]}}
            """;
        // Paths other than /api/projects get "{}", so show, hide and update calls succeed.
        using var h2r = new Recorder(path => path == "/api/projects" ? projects : "{}", 4001);
        var main = Ui.Main(Loopback);
        var settings = OpenSettings(main);

        // The lower_third cue is not expected in the list; the large text and message cues are.
        Assert.True(Ui.Until(() => settings.CuesCombobox.ItemCount == 2));
        Assert.Equal(["c2 (Big)", "c3 (Note)"], settings.CuesCombobox.Items.Cast<string>());
        settings.CuesCombobox.SelectedIndex = 1;
        // Choosing the message cue stores its project, its id and "body" as the field its text
        // goes into.
        Assert.Equal(("p1", "c3", "body"), (main.H2RprojektID, main.H2Rgrafika, main.H2Rgrafika_tartalomtipus));
        Ui.Click(settings.ButtonH2RRefresh); // the lists are filled again, the choice stays
        // The selection must not change within a second of the refresh, and the projects must have
        // been fetched twice.
        Assert.False(Ui.Until(() => main.H2Rgrafika != "c3", 1000));
        Assert.Equal((2, "c3 (Note)"), (h2r.Requests.Count(r => r.StartsWith("GET /api/projects")), settings.CuesCombobox.SelectedItem as string));
        Ui.Click(settings.ButtonH2RShow);
        Assert.True(h2r.Got("POST /api/p1/graphic/c3/show"));

        settings.Close();
        settings = OpenSettings(main);
        Assert.True(Ui.Until(() => settings.CuesCombobox.SelectedItem as string == "c3 (Note)"));
        Ui.Click(settings.ButtonH2RHide);
        Assert.True(h2r.Got("POST /api/p1/graphic/c3/hide"));

        settings.ToggleH2RMmss.IsChecked = true;
        settings.ToggleH2REnable.IsChecked = true;
        main.TextBoxTimer.Text = "00:01:05";
        Ui.Click(main.ButtonStartTimer);
        // From 00:01:05 the first tick posts 01:04 into the cue's body field.
        Assert.True(h2r.Got("""POST /h2r-graphics/p1/updateCue/c3 {"update":{"body":"01:04"}"""));
    }

    private static string Clipboard(Avalonia.Controls.Window w)
    {
        // Waits up to a second for the clipboard read and returns an empty string when no text
        // comes back.
        var read = Avalonia.Input.Platform.ClipboardExtensions.TryGetTextAsync(w.Clipboard!);
        Ui.Until(() => read.IsCompleted, 1000);
        return read.Result ?? "";
    }
}

/*
 * Shows two modal prompts over an owner window. A run counter kept in the settings object brings
 * up a donation reminder whenever it is divisible by 31, and a version check compares the
 * executing assembly's version with a fetched latest version. Each prompt copies its link to the
 * clipboard before opening an UpdateForm, and SetClipboardAsync swallows clipboard errors so the
 * dialog still appears.
 */
using Avalonia.Input.Platform;
using System;
using System.Threading.Tasks;
using ZentaLix.Views;

namespace ZentaLix.Services
{
    public static partial class UpdateService
    {
        public static async Task CheckNumberOfRunsAsync(Avalonia.Controls.Window owner, TimerSettingsManager settings)
        {
            // Counts 0, 31, 62 and so on show the reminder; the value saved afterwards is count
            // plus one, so the next call sees the following number.
            var count = settings.NumberOfRuns;
            if (count % 31 == 0)
            {
                var message = Loc.T("If you are happy with the software, please support\nthe development with the price of a cake.\n\nClick on the link to donation.");
                await SetClipboardAsync(owner, "https://buymeacoffee.com/sample-maker");
                await new UpdateForm(message, "https://buymeacoffee.com/sample-maker").ShowDialog(owner);
                if (count == 2000000000)
                    count = 0;
            }
            settings.NumberOfRuns = count + 1;
            settings.Save();
        }

        public static async Task CheckForUpdateAsync(Avalonia.Controls.Window owner)
        {
            try
            {
                var current = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version ?? new Version(0, 0, 0, 0);
                var latest = await GetLatestVersionAsync();
                // A null latest version skips the prompt, and any exception from the fetch or the
                // dialog is swallowed, so a failed check never reaches the caller.
                if (latest != null && latest > current)
                {
                    await SetClipboardAsync(owner, "https://downloads.example/zentalix/");
                    await new UpdateForm(Loc.F("New version is available.\n\nLatest version: {0}\nInstalled version: {1}\n", latest, current), "https://downloads.example/zentalix/").ShowDialog(owner);
                }
            }
            catch (Exception)
            {
            }
        }

        public static async Task SetClipboardAsync(Avalonia.Controls.Window owner, string text)
        {
            try
            {
                // Without a clipboard the text is silently not copied; the caller still shows its
                // dialog.
                if (owner.Clipboard != null)
                    await owner.Clipboard.SetTextAsync(text);
            }
            catch (Exception)
            {
            }
        }
    }
}

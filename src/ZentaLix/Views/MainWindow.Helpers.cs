/*
 * Small helpers the main window's timer code calls: the beep of a bad wheel step, the reset of the
 * controls after a start that cannot run, and the check that a countdown-to start leaves something
 * to count.
 */
using System;
using System.Threading.Tasks;
using Avalonia.Controls;

namespace ZentaLix.Views;

public partial class MainWindow : Window
{
    /// <summary>The system beep (the terminal bell where there is no other).</summary>
    private static void Beep()
    {
        try { Console.Beep(); }
        catch (Exception) { }
    }

    /// <summary>Puts the timer and its buttons back into the stopped state.</summary>
    private void StopTimerVisual()
    {
        PauseTimer();
        _startTimerRun = false;
        ButtonStartTimer.IsEnabled = true;
        ButtonPauseTimer.IsEnabled = false;
        ButtonStopTimer.IsEnabled = false;
    }

    /// <summary>
    /// A countdown-to start goes ahead only when at least one whole second is left to count; the
    /// target time was already moved to tomorrow when it is past.
    /// </summary>
    private Task<bool> CountdownToHasTimeLeftAsync(TimeSpan remaining)
        => Task.FromResult(remaining >= TimeSpan.FromSeconds(1));
}

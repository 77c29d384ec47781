/*
 * Reads the time fields of the main window: "hh:mm:ss" (or any shorter form TimeSpan accepts, such
 * as "5:30") as a time of day from 00:00:00 to 23:59:59. The result is that time today, so
 * subtracting DateTime.Today gives the duration and subtracting DateTime.Now the time left.
 */
using System;
using System.Globalization;

namespace ZentaLix.Services;

public static class InputParser
{
    public static (bool ok, DateTime time, string? error) TryParseTime(string? text)
    {
        if (TimeSpan.TryParse((text ?? "").Trim(), CultureInfo.InvariantCulture, out TimeSpan ts)
            && ts >= TimeSpan.Zero && ts < TimeSpan.FromDays(1))
            return (true, DateTime.Today + ts, null);
        return (false, DateTime.Today, Loc.T("The specified time format is invalid. Use: 00:00:00"));
    }
}

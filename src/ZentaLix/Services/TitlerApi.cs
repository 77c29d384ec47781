using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.Http;
using System.Text.Json;
using System.Threading.Tasks;

namespace ZentaLix.Services;

/// <summary>
/// Client for Video Utilities Titler's HTTP API.
/// The template list is read from "/json" and text is set through "/control".
///
/// VU's "IP:port" format is accepted anywhere; the scheme is added internally.
/// </summary>
public static class TitlerApi
{
    /// <summary>
    /// Strips a stray http:// or https:// prefix and anything from the first
    /// slash on from user input so none of our URL-building code has to be paranoid.
    /// </summary>
    public static string CleanAddress(string p)
    {
        string s = (p ?? "").Trim();
        foreach (string scheme in new[] { "http://", "https://" })
            if (s.StartsWith(scheme, StringComparison.OrdinalIgnoreCase))
                s = s.Substring(scheme.Length);

        // Cutting at the first slash drops any path, so the result is never more than host and
        // optional port.
        int slash = s.IndexOf('/');
        if (slash >= 0) s = s.Substring(0, slash);
        return s;
    }

    /// <summary>
    /// Normalize any address input — nothing, an IP, "localhost", "localhost:9000",
    /// "http://host:port" — down to a canonical "host:port" string. Missing host
    /// defaults to the supplied fallback (usually the configured Titler IP).
    /// Missing port defaults to 5005.
    /// </summary>
    public static string NormalizeAddress(string input, string fallback = "127.0.0.1")
    {
        string s = CleanAddress(input);
        if (s.Length == 0) s = string.IsNullOrWhiteSpace(fallback) ? "127.0.0.1" : fallback;

        if (s.Equals("localhost", StringComparison.OrdinalIgnoreCase))
            s = "127.0.0.1";
        else if (s.StartsWith("localhost:", StringComparison.OrdinalIgnoreCase))
            s = "127.0.0.1" + s.Substring("localhost".Length);

        // Any colon at all counts as a port being present, so only colon-free hosts get 5005
        // added.
        if (!s.Contains(':'))
            s = $"{s}:5005";

        return s;
    }
    /// <summary>
    /// Pulls the template → editable-textblock-name list out of /json.
    /// </summary>
    public static async Task<List<TitlerTemplate>> GetTemplatesAsync(string ipAndPort)
    {
        string json = await HttpClients.Titler.GetStringAsync($"http://{ipAndPort}/json");
        return ParseTemplates(json);
    }

    /// <summary>Pure JSON parsing, split out from I/O so it's testable.</summary>
    public static List<TitlerTemplate> ParseTemplates(string json)
    {
        var result = new List<TitlerTemplate>();
        // Malformed JSON throws here and is not caught, so the exception reaches the caller of
        // GetTemplatesAsync.
        using var doc = JsonDocument.Parse(json);

        if (!doc.RootElement.TryGetProperty("templates", out var templates)
            || templates.ValueKind != JsonValueKind.Array)
            return result;

        foreach (var t in templates.EnumerateArray())
        {
            string name = t.TryGetProperty("name", out var n) ? n.GetString() ?? "" : "";
            if (name.Length == 0) continue;
            if (!t.TryGetProperty("modules", out var modules)
                || modules.ValueKind != JsonValueKind.Array) continue;

            // The type must equal "textblock" exactly, and Distinct keeps the first-seen order of
            // module names.
            var editable = modules.EnumerateArray()
                .Where(m => m.TryGetProperty("type", out var type)
                            && type.GetString() == "textblock")
                .Select(m => m.TryGetProperty("name", out var mn) ? mn.GetString() ?? "" : "")
                .Where(s => s.Length > 0)
                .Distinct()
                .ToList();

            if (editable.Count == 0) continue;
            // This check runs after the textblock filter, so an earlier same-named template with
            // no textblocks does not block a later one.
            if (result.Any(r => r.Name == name)) continue; // first definition wins
            result.Add(new TitlerTemplate(name, editable));
        }

        return result;
    }

    /// <summary>
    /// Sets one textblock's text through the "settext" control action.
    /// `key` is optional and is only appended when non-empty. Returns whether
    /// Titler answered with a success status.
    /// </summary>
    public static async Task<bool> SetTextAsync(string ipAndPort, string key, string template, string module,
        string value)
    {
        // Every caller-supplied part is escaped, so a value of "5:00 left" is sent as
        // "5%3A00%20left".
        string url = $"http://{ipAndPort}/control" +
                     $"?template={Uri.EscapeDataString(template)}" +
                     $"&module={Uri.EscapeDataString(module)}" +
                     $"&action=settext" +
                     $"&value={Uri.EscapeDataString(value)}";
        if (!string.IsNullOrEmpty(key))
            url += $"&key={Uri.EscapeDataString(key)}";

        // The response body is ignored, and network exceptions propagate here, unlike in
        // IsAvailableAsync.
        using var resp = await HttpClients.Titler.GetAsync(url);
        return resp.IsSuccessStatusCode;
    }

    /// <summary>
    /// True if a Titler instance is answering at the given address, probed
    /// through /json. Connection failures yield false rather than throwing.
    /// </summary>
    public static async Task<bool> IsAvailableAsync(string ipAndPort)
    {
        try
        {
            using var resp = await HttpClients.Titler.GetAsync($"http://{ipAndPort}/json");
            return resp.IsSuccessStatusCode;
        }
        catch (Exception e) when (e is HttpRequestException or TaskCanceledException
                                       or InvalidOperationException or UriFormatException)
        {
            // Only the four listed exception types become false; any other exception still
            // propagates, and a non-success status also returns false above.
            return false;
        }
    }
}

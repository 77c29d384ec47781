/*
 * The other part of UpdateService: asks the update server for the latest version, as the Visual
 * Basic program does. The server answers JSON whose "verzio" field holds the version. Any failure
 * (no network, no such host, bad JSON) gives null, so the caller shows nothing.
 */
using System;
using System.Net.Http;
using System.Text.Json;
using System.Threading.Tasks;

namespace ZentaLix.Services
{
    public static partial class UpdateService
    {
        /// <summary>The update server's start-log address; a test points it at this machine.</summary>
        public static string LatestVersionUrl { get; set; } =
            "https://updates.example/download/log/softwarestart-log.php?key=YOUR_API_KEY&app=" + Uri.EscapeDataString("ZentaLix");

        private static readonly HttpClient UpdateClient = new() { Timeout = TimeSpan.FromSeconds(5) };

        public static async Task<Version?> GetLatestVersionAsync()
        {
            try
            {
                string jsonText = await UpdateClient.GetStringAsync(LatestVersionUrl);
                using var doc = JsonDocument.Parse(jsonText);
                if (doc.RootElement.TryGetProperty("verzio", out JsonElement versionElement))
                {
                    string? versionString = versionElement.GetString();
                    if (!string.IsNullOrEmpty(versionString))
                        return new Version(versionString);
                }
            }
            catch (Exception)
            {
            }
            return null;
        }
    }
}

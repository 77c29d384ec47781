using System;
using System.Net.Http;

namespace ZentaLix.Services;

/// <summary>
/// Shared HttpClient singletons used throughout the application.
/// HttpClient is intended to be long-lived and reused;
/// creating a new instance per call exhausts sockets on Windows.
/// </summary>
public static class HttpClients
{
    /// <summary>H2R cue activation / data requests (2-second timeout).</summary>
    public static readonly HttpClient H2R = new() { Timeout = TimeSpan.FromSeconds(2) };

    /// <summary>vMix manual address input requests (2-second timeout).</summary>
    public static readonly HttpClient VMix = new() { Timeout = TimeSpan.FromSeconds(2) };

    /// <summary>VU Titler address / templates requests (2-second timeout).</summary>
    public static readonly HttpClient Titler = new() { Timeout = TimeSpan.FromSeconds(2) };
}

/*
 * Runs every test on the program's own App (its theme and styles) under Avalonia's headless
 * platform, so no display is needed. Before any test, the update check is pointed at this
 * machine, where nothing answers unless a test serves it.
 */
using System.Runtime.CompilerServices;
using Avalonia;
using Avalonia.Headless;
using ZentaLix;
using ZentaLix.Services;

[assembly: AvaloniaTestApplication(typeof(ZentaLix.Tests.TestAppBuilder))]
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace ZentaLix.Tests;

public static class TestAppBuilder
{
    [ModuleInitializer]
    internal static void NoUpdateServer() => UpdateService.LatestVersionUrl = "http://127.0.0.1:9/";

    public static AppBuilder BuildAvaloniaApp() =>
        AppBuilder.Configure<App>().UseHeadless(new AvaloniaHeadlessPlatformOptions());
}

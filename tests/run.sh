#!/usr/bin/env bash
# Builds both programs and runs both test suites; exits non-zero when anything fails.
# Needs an X display for the Windows Forms tests: without DISPLAY it runs itself under xvfb-run.
set -euo pipefail
cd "$(dirname "$0")/.."
if [ -z "${DISPLAY:-}" ]; then exec xvfb-run -a -s "-screen 0 1920x1080x24" bash "$0" "$@"; fi
export MONO_IOMAP=all
status=0

# GoStreamTimer (Visual Basic, net48 under Mono). The program keeps its files beside the exe it
# runs as, so the build copies the xunit console runner into the tests' output folder and the
# tests run from there. The vMix and H2R tests (trait Category=netns) run in a network namespace
# of their own (root), where the program finds its vMix address on an interface made for them.
gst=tests/GoStreamTimer.Tests/bin/Release/net48
dotnet build src/App.vbproj -c Release -nologo -v q || status=1
dotnet build tests/GoStreamTimer.Tests/GoStreamTimer.Tests.vbproj -c Release -nologo -v q || status=1
mono $gst/xunit.console.exe $gst/GoStreamTimer.Tests.dll -parallel none -notrait Category=netns || status=1
ns=gst-test-$$
if ip netns add "$ns"; then
  trap 'ip netns del "$ns" 2>/dev/null || true' EXIT
  { ip -n "$ns" link set lo up &&
    ip -n "$ns" link add gst0 type veth peer name gst1 &&
    ip -n "$ns" addr add 10.99.0.1/24 dev gst0 &&
    ip -n "$ns" link set gst0 up && ip -n "$ns" link set gst1 up &&
    GST_NETNS_ADDR=10.99.0.1 ip netns exec "$ns" \
      mono $gst/xunit.console.exe $gst/GoStreamTimer.Tests.dll -parallel none -trait Category=netns; } || status=1
  ip netns del "$ns" || true
else
  echo "GoStreamTimer: no network namespace for the vMix and H2R tests (needs root)" >&2; status=1
fi

# ZentaLix (C#, Avalonia, headless tests)
dotnet build src/ZentaLix/ZentaLix.csproj -c Release -nologo -v q || status=1
dotnet test tests/ZentaLix.Tests/ZentaLix.Tests.csproj -c Release -nologo || status=1

exit $status

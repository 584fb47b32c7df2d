#!/usr/bin/env bash
# Starts ECUSTOOL under Mono as a user runs it: builds it when needed, starts the update server
# stand-in (stubs/update-server) and points the program at it through http_proxy, sets the
# Windows caption and status fonts in Mono's registry (what EVTARO.Util's checkFont reads), runs
# ECUSTOOL.exe from its own folder on the display (under xvfb-run -a when DISPLAY is unset) and
# stops the server when the program ends.
# Signing needs a certificate with its key in CurrentUser\My: stubs/make-test-cert.sh makes one.
set -euo pipefail
cd "$(dirname "$0")"
out=001_CyviZo/src/bin/Debug/net48
stamp=$out/.start-built
if [ ! -f "$stamp" ] || [ ! -f stubs/update-server/data/TeamViewerQS.exe ] ||
   [ -n "$(find 001_CyviZo/src 002_ECUSToolManualUpdate/src 003_EVTAROUtil/src stubs -newer "$stamp" \
           -type f -not -path '*/bin/*' -not -path '*/obj/*' -not -path '*/data/*' -print -quit)" ]; then
    dotnet build 001_CyviZo/src/ECUSTOOL.csproj
    dotnet build stubs/HelperProgram/HelperProgram.csproj   # the programs the server hands out
    touch "$stamp"
fi

port=$(python3 -c 'import socket; s=socket.socket(); s.bind(("127.0.0.1", 0)); print(s.getsockname()[1])')
python3 stubs/update-server/server.py "$port" &
server=$!
trap 'kill $server 2>/dev/null' EXIT
export http_proxy=http://127.0.0.1:$port MONO_IOMAP=all

# LOGFONT: 28 bytes (height -12, weight 400) then the UTF-16 face name padded to 32 characters.
csharp -e 'var k = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(@"Control Panel\Desktop\WindowMetrics");
foreach (var n in new[] { "CaptionFont", "StatusFont" }) {
    var b = new byte[92]; b[0] = 0xF4; b[1] = b[2] = b[3] = 0xFF; b[16] = 0x90; b[17] = 1;
    System.Text.Encoding.Unicode.GetBytes("Segoe UI").CopyTo(b, 28);
    k.SetValue(n, b, Microsoft.Win32.RegistryValueKind.Binary); }
k.Close();'

cd "$out"
if [ -n "${DISPLAY:-}" ]; then mono ECUSTOOL.exe; else xvfb-run -a mono ECUSTOOL.exe; fi

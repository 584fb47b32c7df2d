#!/usr/bin/env bash
# Builds the whole solution and runs every test project under Mono + Xvfb, installing first
# what a new machine lacks (Debian packages; NuGet packages come with the restore).
set -euo pipefail
cd "$(dirname "$0")"
need=""
for p in mono-complete xvfb xauth python3 python3-pyftpdlib libreoffice-calc-nogui libreoffice-writer-nogui fonts-dejavu-core openssl; do
    dpkg -s "$p" >/dev/null 2>&1 || need="$need $p"
done
if [ -n "$need" ]; then
    SUDO=""; [ "$(id -u)" = 0 ] || SUDO=sudo
    $SUDO apt-get update
    DEBIAN_FRONTEND=noninteractive $SUDO apt-get install -y $need
fi
dotnet build ECUSTOOL.slnx
export MONO_IOMAP=all
runner=~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe
for t in 003_EVTAROUtil/tests/bin/Debug/net48/EVTAROUtil.Tests.dll \
         002_ECUSToolManualUpdate/tests/bin/Debug/net48/ECUSToolManualUpdate.Tests.dll \
         001_CyviZo/tests/bin/Debug/net48/ECUSTOOL.Tests.dll; do
    xvfb-run -a mono "$runner" "$t" -parallel none
done

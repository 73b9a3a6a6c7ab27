#!/usr/bin/env bash
# Installs what is missing (Mono, Xvfb), builds, and runs the tests under Mono in a virtual display.
set -euo pipefail
cd "$(dirname "$0")/.."
if ! command -v mono >/dev/null || ! command -v xvfb-run >/dev/null || ! command -v xauth >/dev/null; then
  apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y mono-complete xvfb xauth
fi
dotnet build tests/Tests.vbproj
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
# A fresh temp folder and home keep the tests' notification files and settings apart.
work=$(mktemp -d)
TMPDIR=$work HOME=$work MONO_IOMAP=all xvfb-run -a mono "$packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" tests/bin/Debug/net48/Tests.dll

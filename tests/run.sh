#!/bin/bash
# Builds everything and runs all tests: bash tests/run.sh (from the project's root)
set -euo pipefail
cd "$(dirname "$0")/.."
bash stubs/build.sh
dotnet build Astro.sln -c Release
out=tests/bin/Release/net48
cp "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/* "$out/"
export LD_LIBRARY_PATH="$PWD/stubs/lib" PATH="$PWD/stubs:$PATH" ASTRO_PING_HOST=127.0.0.1
export ASTRO_CLIPBOARD="$(mktemp)" XDG_CONFIG_HOME="$(mktemp -d)"
xvfb-run -a mono "$out/xunit.console.exe" "$out/AstroTests.dll" -parallel none "$@" < /dev/null

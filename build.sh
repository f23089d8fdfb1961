#!/usr/bin/env bash
# Builds every project of ECT.sln into Bin/ and runs all tests (net48 under Mono, inside Xvfb).
# The test projects run one after the other: they share the registry, the ECU stand-in and the IPC ports.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
# Mono's file dialogs open on the desktop folder when the folder they last used is gone (a test's
# temporary folder), and stop on a message box when there is no desktop folder either.
mkdir -p "$HOME/Desktop"
dotnet build ECT.sln -c Debug -nologo -v q -m
for t in tests/CsTests/CsTests.csproj tests/VbTests/VbTests.vbproj; do
  xvfb-run -a dotnet test "$t" --no-build -nologo
done

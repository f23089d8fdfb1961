#!/usr/bin/env bash
# Builds every project of ECT.sln into Bin/ and runs all tests (net48 under Mono, inside Xvfb).
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build ECT.sln -c Debug -nologo -v q -m
xvfb-run -a dotnet test ECT.sln --no-build -nologo

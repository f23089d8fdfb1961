#!/usr/bin/env bash
# Stand-in for the installers of the ECU communication server and of the suite: writes the
# registry values the programs read at start, through Mono's own registry (files: HKLM under
# /etc/mono/registry, or $MONO_REGISTRY_PATH when set; HKCU under ~/.mono/registry).
#   ECUCommServer: Class, FileName (the server program stand-in, Bin/ECUCommServer.exe), WinName
#   ECUCommClient\ECTSettings: IP (this machine) and Path (the data folder, default the repository)
# and makes the data folder's Common folder (files the tools share, such as the charting tool's default channel list).
# Usage, after the build: bash stubs/setup-registry.sh [data folder]
set -euo pipefail
root="$(cd "$(dirname "$0")/.." && pwd)"
data="${1:-$root}"
csharp -e "
var server = @\"HKEY_LOCAL_MACHINE\\Software\\ELVENO Technology Srl\\ECUCommServer\";
var client = @\"HKEY_LOCAL_MACHINE\\Software\\ELVENO Technology Srl\\ECUCommClient\\ECTSettings\";
Microsoft.Win32.Registry.SetValue(server, \"Class\", \"ECUCommServer.Application\");
Microsoft.Win32.Registry.SetValue(server, \"FileName\", @\"$root/Bin/ECUCommServer.exe\");
Microsoft.Win32.Registry.SetValue(server, \"WinName\", \"ECServer TCP/IP\");
Microsoft.Win32.Registry.SetValue(client, \"IP\", \"127.0.0.1\");
Microsoft.Win32.Registry.SetValue(client, \"Path\", @\"$data\");
"
mkdir -p "$data/Common"

#!/usr/bin/env bash
# Builds EasyTunnel if needed, starts the stand-in SSH server and web site, and starts the
# program from its output folder (where plink.exe, the stand-in from stubs/, lies beside it),
# with the stand-in browser stubs/xdg-open on PATH.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build src -c Release -nologo -v q
bash stubs/ssh-server.sh
bash stubs/update-site.sh >/dev/null 2>&1 &
export PATH="$PWD/stubs:$PATH"
cd src/bin/Release/net48
exec mono EasyTunnel.exe

#!/usr/bin/env bash
# Builds one of the three programs and starts it here, under Mono, with the stand-ins it needs
# laid beside it (see README.md):  ./start.sh DXF2PDMS | PrdIns | AutoInstall
# Without a desktop (no DISPLAY) it runs under Xvfb.
set -euo pipefail
cd "$(dirname "$0")"
case "${1:-}" in
  DXF2PDMS) project=001_DXF2PDMS/src/DXF2PDMS.vbproj ;;
  PrdIns) project=002_PrdIns/src/PrdIns.vbproj ;;
  AutoInstall) project=003_AutoInstall/src/AutoInstall.vbproj ;;
  *) echo "usage: $0 DXF2PDMS|PrdIns|AutoInstall" >&2; exit 2 ;;
esac
for p in "$project" stubs/StandIn/StandIn.vbproj; do dotnet build "$p" -nologo -v q -clp:ErrorsOnly; done
bin=$PWD/$(dirname "$project")/bin/Debug/net48
standin=$PWD/stubs/StandIn/bin/Debug/net48/StandIn.exe
case "$1" in
  PrdIns)
    # The CD's installers.
    for setup in SSTLM Client; do mkdir -p "$bin/$setup"; cp "$standin" "$bin/$setup/Setup.exe"; done ;;
  AutoInstall)
    # ConfigService.exe beside it, cmd.exe on PATH, and the Environment key that Windows always has.
    cp "$standin" "$bin/ConfigService.exe"
    mkdir -p "$bin/stand-ins" && cp "$standin" "$bin/stand-ins/cmd.exe" && chmod +x "$bin/stand-ins/cmd.exe"
    export PATH="$bin/stand-ins:$PATH"
    mkdir -p "${MONO_REGISTRY_PATH:-/etc/mono/registry}/LocalMachine/system/currentcontrolset/control/session manager/environment" ;;
esac
cd "$bin"
export MONO_IOMAP=all
exe=$(basename "$project" .vbproj).exe
if [ -n "${DISPLAY:-}" ]; then exec mono "$exe"; else exec xvfb-run -a mono "$exe"; fi

#!/usr/bin/env bash
# Arranca IntegracionAldator bajo Mono en la pantalla actual ($DISPLAY); compila antes si hace falta.
set -euo pipefail
cd "$(dirname "$0")"

dotnet build src/IntegracionAldator.vbproj -nologo -v q
cd src/bin/Debug/net48
exec mono IntegracionAldator.exe

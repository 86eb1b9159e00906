#!/usr/bin/env bash
# Arranca IntegracionAldator bajo Mono en la pantalla actual ($DISPLAY); compila antes si hace falta.
set -euo pipefail
cd "$(dirname "$0")"

dotnet build src/IntegracionAldator.vbproj -nologo -v q
cd src/bin/Debug/net48
# Sin motor de Access no hay ADOX que cree el fichero: un fichero vacío es una base SQLite vacía
# para el sustituto de stubs/OleDb, y AsegurarBaseDatos crea en él las tablas.
[ -f AldatorEjemplo.accdb ] || : > AldatorEjemplo.accdb
exec mono IntegracionAldator.exe

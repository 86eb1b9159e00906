#!/usr/bin/env bash
# Arranca IntegracionAldator bajo Mono en la pantalla actual ($DISPLAY); compila antes si hace falta.
# Antes arranca el sustituto del servicio ALDATOR (stubs/AldatorServidor) en 127.0.0.1:8787 con la
# clave de src/App.config, y lo para al salir el programa. Guarda sus documentos en AldatorServidor.json,
# junto a la base del programa: una compilación desde cero empieza con las dos vacías.
set -euo pipefail
cd "$(dirname "$0")"

dotnet build src/IntegracionAldator.vbproj -nologo -v q
dotnet build stubs/AldatorServidor/AldatorServidor.vbproj -nologo -v q

mono stubs/AldatorServidor/bin/Debug/net48/AldatorServidor.exe 8787 6f1d2c3b4a5e4f708192a3b4c5d6e7f8 \
  src/bin/Debug/net48/AldatorServidor.json &
servidor=$!
trap 'kill $servidor 2> /dev/null' EXIT

cd src/bin/Debug/net48
# Sin motor de Access no hay ADOX que cree el fichero: un fichero vacío es una base SQLite vacía
# para el sustituto de stubs/OleDb, y AsegurarBaseDatos crea en él las tablas.
[ -f AldatorEjemplo.accdb ] || : > AldatorEjemplo.accdb
mono IntegracionAldator.exe

#!/usr/bin/env bash
# Compila el programa y las pruebas, y ejecuta las pruebas con nunit3-console bajo Mono y Xvfb.
# La última línea es "N passed, N failed"; sale con error si algo falla.
set -euo pipefail
cd "$(dirname "$0")"

dotnet build tests/IntegracionAldator.Tests.vbproj -nologo -v q

paquetes=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: *//')
consola="$paquetes/nunit.consolerunner/3.16.3/tools/nunit3-console.exe"
salida=$(mktemp)
codigo=0
xvfb-run -a -s "-screen 0 1600x1000x24" mono "$consola" tests/bin/Debug/net48/IntegracionAldator.Tests.dll \
  --noresult --noheader 2>&1 | tee "$salida" || codigo=$?

resumen=$(grep -m1 "Test Count:" "$salida" || true)
rm -f "$salida"
[ -n "$resumen" ] || { echo "no se ejecutó ninguna prueba" >&2; exit 1; }
pasadas=$(echo "$resumen" | sed -E 's/.*Passed: ([0-9]+).*/\1/')
fallidas=$(echo "$resumen" | sed -E 's/.*Failed: ([0-9]+).*/\1/')
echo "$pasadas passed, $fallidas failed"
[ "$codigo" = 0 ] && [ "$fallidas" = 0 ]

#!/bin/bash
# Builds both programs and the tests, and runs the tests: NUnit under Mono, in the tests' output
# folder made ready as a program folder (stubs/preparar.sh).
set -e
raiz=$(cd "$(dirname "$0")" && pwd)
dotnet build "$raiz/tests/Pruebas.vbproj" -nologo -v q
salida=$raiz/tests/bin/Debug/net48
source "$raiz/stubs/preparar.sh" "$salida"
# Las colas en que imprimen las pruebas, antes de que empiecen: Mono lee las impresoras de CUPS
# una sola vez por proceso.
for cola in Mostrador Oficina Almacen Barra Cocina Caja; do "$raiz/stubs/cola-pdf.sh" "$cola"; done
cd "$salida"
mono nunit3-console.exe Pruebas.dll --inprocess --noresult "$@"

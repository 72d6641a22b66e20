#!/bin/bash
# Starts one of the two programs, after ./test.sh (or dotnet build) has built it:
#   ./start.sh ComprobarComandas     ./start.sh ConexionAndroid
raiz=$(cd "$(dirname "$0")" && pwd)
case "$1" in
    ComprobarComandas) carpeta=$raiz/001_ComprobarComandas/src/bin/Debug/net48 ;;
    ConexionAndroid) carpeta=$raiz/002_ConexionAndroid/src/bin/Debug/net48 ;;
    *) echo "uso: $0 ComprobarComandas|ConexionAndroid" >&2; exit 2 ;;
esac
source "$raiz/stubs/preparar.sh" "$carpeta"
cd "$carpeta" && exec mono "$1.exe"

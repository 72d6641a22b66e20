#!/bin/bash
# Prepares this machine and the program folder given as $1 for running a program here, with the
# stand-ins of stubs/ (see README): the databases made from the schemas when missing, the winspool
# stand-in and the barcode font placeholder beside the program, the environment Mono needs, an X
# display, CUPS with a cups-pdf queue for every printer in the impresoras table (stubs/cola-pdf.sh), www.google.es
# pointed at this machine, and the xdg-open stand-in first on PATH. Meant to be sourced.
raiz=$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)
carpeta=$1

for bd in hosteleria.mdb:schema/hosteleria.sql Informes.mdb:schema/Informes.sql \
          BDComandas.db:stubs/BDComandas.sql BD2017.db:stubs/BD2017.sql; do
    [ -f "$carpeta/${bd%%:*}" ] || sqlite3 "$carpeta/${bd%%:*}" < "$raiz/${bd#*:}"
done
[ -f "$carpeta/libwinspool.Drv.so" ] || "$raiz/stubs/winspool/build.sh" "$carpeta"
[ -f "$carpeta/c39hrp24dhtt.ttf" ] || cp /usr/share/fonts/truetype/dejavu/DejaVuSans.ttf "$carpeta/c39hrp24dhtt.ttf"

export MONO_IOMAP=all LANG=es_ES.UTF-8
export PATH="$raiz/stubs/bin:$PATH"
if [ -z "$DISPLAY" ]; then
    Xvfb :99 -screen 0 1280x1024x24 >/dev/null 2>&1 &
    export DISPLAY=:99
    sleep 1
fi
getent hosts www.google.es >/dev/null || echo "127.0.0.1 www.google.es" >> /etc/hosts

cupsd_activo() { LC_ALL=C lpstat -r 2>/dev/null | grep -q "is running"; }
cupsd_activo || { /usr/sbin/cupsd; until cupsd_activo; do sleep 0.1; done; }
sqlite3 "$carpeta/hosteleria.mdb" "select distinct impresora from impresoras where impresora <> ''" |
    while read -r impresora; do "$raiz/stubs/cola-pdf.sh" "$impresora"; done

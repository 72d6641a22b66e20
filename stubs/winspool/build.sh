#!/bin/sh
# Builds libwinspool.Drv.so (stand-in for winspool.drv) into the folder given (default: this one).
exec gcc -shared -fPIC -O2 -Wall -o "${1:-$(dirname "$0")}/libwinspool.Drv.so" "$(dirname "$0")/winspool.c" -lcups

#!/bin/sh
# Makes the printer named $1 a cups-pdf queue, when there is none of that name: what it prints
# lands as PDF in ~/PDF/$1/ (cupsd must be running; see preparar.sh).
lpstat -p "$1" >/dev/null 2>&1 && exit 0
echo 'Out ${HOME}/PDF/'"$1" > "/etc/cups/cups-pdf-$1.conf"
lpadmin -p "$1" -v "cups-pdf:/$1" -E -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd 2>/dev/null

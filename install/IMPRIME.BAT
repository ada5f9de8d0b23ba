#!/bin/sh
# Imprime la etiqueta (el fichero que da el programa, con "\" entre carpetas) en la impresora por
# defecto de CUPS.
lp "$(printf %s "$1" | tr '\\' /)"

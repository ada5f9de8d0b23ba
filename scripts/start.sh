#!/usr/bin/env bash
# Starts Prinerex: builds it, starts MariaDB and the SQL Server stand-in (scripts/services.sh), lays out
# the install folder that Main expects and runs the program under Mono (under Xvfb when there is no
# display). Main wants its folder at <drive>\WSOFYS-7: here the drive is the folder /C, so the program is
# /C/WSOFYS-7/Zenvavik.EXE and the company that CONFIG.TXT names as C:\SOFYSDAT\EMP1 is /C/SOFYSDAT/EMP1
# (the program runs in /, where C: is a link to /C). Needs write access to / for /C and /C:.
set -euo pipefail
cd "$(dirname "$0")/.."
raiz=$(pwd)

dotnet build src/Prinerex.vbproj -nologo -v q -clp:ErrorsOnly
source scripts/services.sh

bin=$raiz/src/bin/Debug/net48
mkdir -p /C/WSOFYS-7 /C/SOFYSDAT/EMP1 /C/BRALETRO-10
[ -e /C: ] || ln -s /C /C:
cp "$bin"/*.dll /C/WSOFYS-7/
cp "$bin/Zenvavik.exe" /C/WSOFYS-7/Zenvavik.EXE
cp "$bin/Zenvavik.exe.config" /C/WSOFYS-7/Zenvavik.EXE.config
cp "$bin/Zenvavik.exe.config" /C/WSOFYS-7/zenvavik.exe.config
# Main only looks for this file before the login (the Epelsa scale control): the stand-in of stubs/EpelOcx.
cp "$bin/EpelOcx.dll" /C/WSOFYS-7/AxInterop.EpelOcx.dll
# The settings are the program's once laid out (it adds companies and rewrites passwords in them).
[ -e /C/WSOFYS-7/CONFIG.TXT ] || cp install/CONFIG.TXT /C/WSOFYS-7/CONFIG.TXT
[ -e /C/SOFYSDAT/EMP1/SOFYSSQL.TXT ] || cp install/SOFYSSQL.TXT /C/SOFYSDAT/EMP1/SOFYSSQL.TXT
# The picture the touch screens draw their buttons on (TpvTac_Inicio).
cp install/BpcBot01.png /C/WSOFYS-7/BpcBot01.png
# Graba_Odbc writes its values into this key and can't create it on Mono (it clones an ODBC driver entry).
mkdir -p ~/.mono/registry/CurrentUser/software/odbc/odbc.ini/braletro

cd /
export LANG=es_ES.UTF-8 MONO_IOMAP=all
if [ -n "${DISPLAY:-}" ]; then
  exec mono /C/WSOFYS-7/Zenvavik.EXE "$@"
else
  exec xvfb-run -a -s "-screen 0 1280x1024x24" mono /C/WSOFYS-7/Zenvavik.EXE "$@"
fi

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
source scripts/servidores.sh

bin=$raiz/src/bin/Debug/net48
mkdir -p /C/WSOFYS-7 /C/SOFYSDAT/EMP1 /C/BRALETRO-10
# The folders the scale jobs exchange their files in with the Dibal (DFS) and Bizerba programs.
mkdir -p /C/DIBAL_DFS/BALANZAS "/C/BIZERBA/BALANZAS/TO BIZERBA" "/C/BIZERBA/BALANZAS/TO HOST" /C/BIZERBA/BALANZAS/TICKETS
# The Bizerba scales' program, the stand-in of stubs/Bizerba, under its name and the batch file's the
# program runs it by (BIZERBASOFYS.BAT, written by the program only when missing), and its configuration.
for programa in bizerba.exe BIZERBASOFYS.BAT; do install -m 755 "$bin/bizerba.exe" "/C/BIZERBA/BALANZAS/$programa"; done
cp install/BIZERBA_BRALETRO.XML /C/BIZERBA/BALANZAS/
# Mono starts a program named C:\BIZERBA\... as /BIZERBA/... (it drops the drive): the link takes it to
# C:\BIZERBA of the folder the program runs in, where its files are.
ln -sfn /proc/self/cwd/C:/BIZERBA /BIZERBA
[ -e /C: ] || ln -s /C /C:
# The listings the program looks for in <drive>\BRALETRO-S7: blank placeholders (the report stand-in reads no layout).
mkdir -p /C/BRALETRO-S7 && cp -n install/BRALETRO-S7/*.RPT /C/BRALETRO-S7/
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
# The signature pad's background (TopazForm) and the mark stamped on a signed PDF (Firmar): blank placeholders;
# the PDFs to sign are picked from C:\SOFYSDAT\FIRMAR.
cp install/Firma.bmp install/FIRMA_V.PNG /C/WSOFYS-7/
mkdir -p /C/SOFYSDAT/FIRMAR
# The hand-held terminal's transfer program, the stand-in of stubs/PtComm3, under the name the program
# checks (ptcomm3.exe) and the one it runs (ptcomm3, which Windows completes), and its batch files.
mkdir -p /C/jgplus5
cp "$bin/ptcomm3.exe" /C/jgplus5/ptcomm3.exe
cp "$bin/ptcomm3.exe" /C/jgplus5/ptcomm3
for f in install/PT600*.TXT; do [ -e "/C/WSOFYS-7/${f#install/}" ] || cp "$f" /C/WSOFYS-7/; done
# "Crear Empresa" restores the empty company (the company of db/empresa.sql) with the script CREATE7.SQL
# through osql. The programs the code runs by name are the stand-in of stubs/Programas: osql, NOTEPAD,
# XCOPY and AcroRd32.exe on the PATH from C:\WINDOWS, ARJ (Debian's arj behind it) where the code runs it.
cp install/CREATE7.SQL install/VACIASQL.bak /C/WSOFYS-7/
mkdir -p /C/WINDOWS
install -m 755 "$bin/Programas.exe" /C/WINDOWS/Programas.exe
for programa in /C/WINDOWS/osql /C/WINDOWS/NOTEPAD /C/WINDOWS/XCOPY /C/WINDOWS/AcroRd32.exe /C/WSOFYS-7/ARJ /C/WSOFYS-7/ARJ.EXE; do
  ln -sf /C/WINDOWS/Programas.exe "$programa"
done
export PATH=/C/WINDOWS:$PATH
# Acrobat's setup registers its program in App Paths, where the program looks it up (Abre_Fichero "ACROBAT"):
# here in Mono's registry, as the stand-in in C:\WINDOWS.
acrobat="/etc/mono/registry/LocalMachine/software/microsoft/windows/currentversion/app paths/acrord32.exe"
mkdir -p "$acrobat" && printf '<values>\n<value name=""\ntype="string">/C/WINDOWS/AcroRd32.exe</value>\n</values>\n' >"$acrobat/values.xml"
# The downloads' folder is ZACT7 and zact7 in the code, one folder on Windows.
mkdir -p /C/SOFYSDAT/ZACT7
[ -e /C/SOFYSDAT/zact7 ] || ln -s ZACT7 /C/SOFYSDAT/zact7
# The label template and the command that prints a label (Etiquetadora takes both from WSOFYS-7).
cp install/ETIQUETA.TXT /C/WSOFYS-7/ETIQUETA.TXT
install -m 755 install/IMPRIME.BAT /C/WSOFYS-7/IMPRIME.BAT
# The help of the screens (FR_AYUDA, F1): <drive>\AYUDA-7\A-<screen>.RTF.
mkdir -p /C/AYUDA-7 && cp install/AYUDA-7/*.RTF /C/AYUDA-7/
# Graba_Odbc writes its values into this key and can't create it on Mono (it clones an ODBC driver entry).
mkdir -p ~/.mono/registry/CurrentUser/software/odbc/odbc.ini/braletro

cd /
export LANG=es_ES.UTF-8 MONO_IOMAP=all
if [ -n "${DISPLAY:-}" ]; then
  exec mono /C/WSOFYS-7/Zenvavik.EXE "$@"
else
  exec xvfb-run -a -s "-screen 0 1280x1024x24" mono /C/WSOFYS-7/Zenvavik.EXE "$@"
fi

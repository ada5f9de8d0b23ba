#!/usr/bin/env bash
# Builds the stand-ins, the program and the tests, starts the database services, runs the tests under Mono.
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build tests/Prinerex.Tests/Prinerex.Tests.vbproj -nologo -v q -clp:ErrorsOnly
# CI starts from empty databases, loaded from the db/ of this checkout, and empty print and FTP folders.
if [ -n "${CI:-}" ]; then
  export PRINEREX_DB=$(mktemp -d /var/tmp/prinerex-ci-XXXX) PRINEREX_CUPS=$(mktemp -d /var/tmp/prinerex-cups-XXXX) PRINEREX_FTP_DIR=$(mktemp -d /var/tmp/prinerex-ftp-XXXX)
  chmod 755 "$PRINEREX_CUPS" "$PRINEREX_FTP_DIR"  # their users (lp, the FTP account) go through them
fi
source scripts/services.sh
source scripts/cups.sh
source scripts/ftp.sh
source scripts/servidores.sh
source scripts/imap.sh
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
# Each test class runs in a process of its own (the program keeps its session in shared variables, which
# one class's screens leave behind), with a time limit; options given to this script make one run instead.
clases=()
if [ $# -eq 0 ]; then
  for f in tests/Prinerex.Tests/*.vb; do
    grep -q "<Fact\|<Theory" "$f" && clases+=($(sed -n 's/^Public Class \([A-Za-z0-9_]*\).*/Prinerex.Tests.\1/p' "$f"))
  done
fi
cd tests/Prinerex.Tests/bin/Debug/net48
export LANG=es_ES.UTF-8 MONO_IOMAP=all
resultado=0
rm -f resultados*.xml salida-*.txt
if [ ${#clases[@]} -eq 0 ]; then
  timeout 1800 xvfb-run -a mono "$runner" Prinerex.Tests.dll -parallel none -xml resultados.xml "$@" || resultado=$?
else
  # One X server for all of them. Each test's end is also written to salida-<class>.txt: Mono may hang as a
  # class's test domain unloads, after its tests have run (its timer thread, aborted in the middle of a
  # sort), and then the XML results are never written; such a run is stopped 30 seconds after its end.
  xvfb-run -a bash -c 'for c in "${@:2}"; do
      timeout 300 mono "$1" Prinerex.Tests.dll -parallel none -verbose -xml "resultados-$c.xml" -class "$c" >"salida-$c.txt" 2>&1 &
      p=$! s=0
      while kill -0 $p 2>/dev/null && [ $s -lt 30 ]; do sleep 1; grep -q "  Finished:" "salida-$c.txt" && s=$((s+1)); done
      pkill -9 -P $p 2>/dev/null
      wait $p || echo "test.sh: $c falló o no acabó" >&2
      grep -v "\[STARTING\]\|\[FINISHED\]" "salida-$c.txt"
    done' bash "$runner" "${clases[@]}"
fi
python3 - "${clases[@]}" <<'EOF2' || resultado=1
import sys, xml.etree.ElementTree as ET
passed = failed = skipped = 0
for c in sys.argv[1:] or ['']:
    try:
        a = ET.parse(f'resultados-{c}.xml' if c else 'resultados.xml').getroot().find('assembly')
    except (OSError, ET.ParseError):
        salida = open(f'salida-{c}.txt', errors='replace').read() if c else ''
        if '  Finished:' not in salida:
            print(f'{c or "tests"}: no results (the run stopped)'); failed += 1; continue
        print(f'{c}: results read from its output (Mono hung as the class ended)')
        a = {'passed': salida.count('[FINISHED]') - salida.count('[FAIL]'), 'failed': salida.count('[FAIL]'), 'skipped': salida.count('[SKIP]')}
    passed += int(a.get('passed')); failed += int(a.get('failed')) + int(a.get('errors', 0)); skipped += int(a.get('skipped'))
print(f"{passed} passed, {failed} failed, {skipped} skipped")
sys.exit(1 if failed else 0)
EOF2
exit $resultado

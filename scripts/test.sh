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
cd tests/Prinerex.Tests/bin/Debug/net48
export LANG=es_ES.UTF-8 MONO_IOMAP=all
resultado=0
rm -f resultados.xml
xvfb-run -a mono "$runner" Prinerex.Tests.dll -parallel none -xml resultados.xml "$@" || resultado=$?
python3 - <<'EOF2'
import xml.etree.ElementTree as ET
a = ET.parse('resultados.xml').getroot().find('assembly')
print(f"{int(a.get('passed'))} passed, {int(a.get('failed')) + int(a.get('errors', 0))} failed, {int(a.get('skipped'))} skipped")
EOF2
exit $resultado
